' Computes the payroll deduction concepts 52 to 56B for one worker and period by reading and
' writing the Total, Exento and Gravado fields of the concept objects held in the shared
' CLS_COLLECTION_CONCEPTOS. Each function first checks whether the concept was captured by hand
' and, if so, takes a captured value (Cap1, or the first nonzero of Cap1 to Cap3). Otherwise it
' derives the total from other concepts' totals, the global parameters in gPARAMS02 and global
' DataTables. The functions read each other's results (53D reads 53, 55 reads 52, 56 reads DNOM,
' which 52 can raise), so the caller's order of calls decides which values they see. Exceptions
' are caught and shown in a MessageBox, and any totals written before the failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CODIFICACION

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 from SueldoIntegrado, the rate row from dbPORCIMSS and day counts taken
    ''' from the period's concepts, and also writes 52A as the capped part of that sum. The
    ''' parameter operacion takes part only in the extra-day rule below.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim diasmes As Integer
            Dim ValorSalarioMinimo As Double
            Dim cPAT As Double
            Dim Dias As Integer
            Dim uniones As String
            Dim dr As DataRow
            Dim lqfPorcent As Double
            Dim lqfSalMin As Double
            Dim cvtPorcent As Double
            Dim cvtSalMin As Double
            Dim ivtPorcent As Double
            Dim ivtSalMin As Double
            Dim drs() As DataRow
            Dim cvst As Integer
            Dim ivst As Integer
            Dim ValorSalarioMinimoIntegrado As Double

            ' Concept 52's AplicaUma decides whether the daily base is UMA_Diario ("SI") or
            ' SalarioMinimoDf. This base sets the 3x threshold for lqf and the caps for cvs and
            ' ivs.
            ValorSalarioMinimo = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ValorSalarioMinimoIntegrado = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' diasmes is used only to detect a 31-day month in the extra-day rule.
            diasmes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dias = oANUAL("DAUS").AcumuladoMensual
            Dias = Dias - (oANUAL("DINCAP").AcumuladoMensual + oANUAL("DIASM").AcumuladoMensual + oANUAL("DIAST").AcumuladoMensual)
            Dim dAcumFaltas As Integer
            If dAcumFaltas >= 7 Then
                Dias = Dias - 7
            Else
                Dias = 0
            End If


            Dim dias_periodo As Integer
            ' Period day count: DAUS total less the DINCAP, DIASM and DIAST totals, e.g. 15 - (2 +
            ' 0 + 1) = 12.
            dias_periodo = oCONCEPTOS("DAUS").Total
            dias_periodo = dias_periodo - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            Dim DiasImss As Integer = Dias + dias_periodo

            DiasImss = IIf(DiasImss < 0, 0, DiasImss)

            ' cvt is the base day count for the rate components: the period's DVIG plus DPEND
            ' totals.
            Dim cvt As Integer = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total
            Dim incTrabajadorPendiente As Integer = 0

            ' Adds one day only when every condition holds: a 31-day month, a period category
            ' starting with Q or M, a month-end period, CategoriaFactor "C", PagoConfianza on and
            ' operacion "N". VB's And evaluates every operand.
            If diasmes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                incTrabajadorPendiente = 1
            End If

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            cvt = cvt + incTrabajadorPendiente
            ' cvt1 to cvt3 are cvt less the three day totals. cpt and cpt1 also subtract
            ' dias_periodo, and every value is clamped at zero. Example: cvt 15, deductions 3,
            ' dias_periodo 12 gives cvt1 = 12 and cpt = 0.
            Dim cvt1 As Integer = cvt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            Dim cvt2 As Integer = cvt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            Dim cvt3 As Integer = cvt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            Dim cpt As Integer = cvt - dias_periodo - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            Dim cpt1 As Integer = cvt - dias_periodo - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            cvt1 = IIf(cvt1 < 0, 0, cvt1)
            cvt2 = IIf(cvt2 < 0, 0, cvt2)
            cvt3 = IIf(cvt3 < 0, 0, cvt3)
            cpt = IIf(cpt < 0, 0, cpt)
            cpt1 = IIf(cpt1 < 0, 0, cpt1)

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or zero. Only a Cap1
            ' value is also added to DNOM, which d_56_CreditoInfonavit later sums into its day
            ' count. Exit Function leaves 52A untouched.
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0.0#
                End If
                Exit Function
            Else
                ' Uncaptured workers whose daily wage is below SalarioMinimoDf x 1.0452 get 52 = 0
                ' and 52A is not written. SalarioMinimoDf is used here whatever AplicaUma says,
                ' e.g. 200 gives a threshold of 209.04.
                If oTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    oCONCEPTOS("52").Total = 0
                    Exit Function
                End If
            End If

            cPAT = (oCONCEPTOS("DVAC").Total * oCONCEPTOS("21").Total + oCONCEPTOS("30").Total) / 365
            cPAT = (oCONCEPTOS("10").Total + oCONCEPTOS("19").Total + oCONCEPTOS("18").Total + oCONCEPTOS("17").Total + oCONCEPTOS("45").Total) / cvt
            ' percepcion is the base for the three uncapped components lqf, cvt_ and ivt_.
            Dim percepcion As Double = oTRABAJADOR.SueldoIntegrado
            ' Takes the rate row with the latest FECHA not after now. Now is concatenated into the
            ' filter as text in the current culture's date format. With no matching row every
            ' percentage and cap stays 0, so every component and both totals come out 0.
            drs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If drs.Length > 0 Then
                dr = drs(0)
                ' DBNull columns become 0. The variables read, in order, the columns cpt, pdt,
                ' crpt, ivt, cvt, cvst and ivst.
                lqfPorcent = IIf(IsDBNull(dr("cpt")) = False, dr("cpt"), 0.0#)
                cvtPorcent = IIf(IsDBNull(dr("pdt")) = False, dr("pdt"), 0.0#)
                ivtPorcent = IIf(IsDBNull(dr("crpt")) = False, dr("crpt"), 0.0#)
                cvtSalMin = IIf(IsDBNull(dr("ivt")) = False, dr("ivt"), 0.0#)
                ivtSalMin = IIf(IsDBNull(dr("cvt")) = False, dr("cvt"), 0.0#)
                cvst = IIf(IsDBNull(dr("cvst")) = False, dr("cvst"), 0)
                ivst = IIf(IsDBNull(dr("ivst")) = False, dr("ivst"), 0)
            End If

            ' Only the part of the integrated salary above 3 times the base is charged. Example:
            ' (800 - 3 x 100) x 1.1% x 12 days = 66. A salary below the threshold gives a negative
            ' that is clamped to 0.
            Dim lqf As Double = (percepcion - ValorSalarioMinimo * 3) * (lqfPorcent / 100) * cvt1
            lqf = IIf(lqf < 0, 0, lqf)
            ' These two components apply their percentage to the whole integrated salary, per day,
            ' over cvt2 and cvt3 days.
            Dim cvt_ As Double = percepcion * (cvtPorcent / 100) * cvt2
            Dim ivt_ As Double = percepcion * (ivtPorcent / 100) * cvt3
            Dim cvs As Double
            ' The salary for cvs is capped at ivst times the base. Example: with ivst 25 and base
            ' 100, a SueldoIntegrado of 3000 is charged as 2500 x cvtSalMin% x cpt. An ivst of 0
            ' makes the cap 0, so cvs is 0.
            If oTRABAJADOR.SueldoIntegrado >= ivst * ValorSalarioMinimo Then
                cvs = ValorSalarioMinimo * ivst * (cvtSalMin / 100) * cpt
            Else
                cvs = oTRABAJADOR.SueldoIntegrado * (cvtSalMin / 100) * cpt
            End If
            Dim ivs As Double
            ' ivs follows the same capping with cvst as the multiple, ivtSalMin as the rate and
            ' cpt1 as the days.
            If oTRABAJADOR.SueldoIntegrado >= cvst * ValorSalarioMinimo Then
                ivs = ValorSalarioMinimo * cvst * (ivtSalMin / 100) * cpt1
            Else
                ivs = oTRABAJADOR.SueldoIntegrado * (ivtSalMin / 100) * cpt1
            End If
            lqf = IIf(lqf < 0.0#, 0.0#, lqf)

            ' 52 holds all five components, and 52A holds only the two capped ones, so 52A is
            ' always part of 52 on this path.
            oCONCEPTOS("52").Total = lqf + cvt_ + ivt_ + cvs + ivs
            oCONCEPTOS("52A").Total = cvs + ivs
        Catch ex As Exception
            ' The exception is not rethrown, so the caller continues with whatever totals were
            ' already set.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52A has its Total replaced by Cap1, overriding any cvs + ivs written by d_52_Imss
    ''' if that ran earlier. Otherwise Total is kept. Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("52A").Capturado = True Then oCONCEPTOS("52A").Total = oCONCEPTOS("52A").Cap1
            oCONCEPTOS("52A").Exento = 0.0#
            oCONCEPTOS("52A").Gravado = 0.0#
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    'Proposito		: Funcion para el calculo.
    '------------------------------------------------------------------------------------------------------------------------
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("52D").Capturado = True Then oCONCEPTOS("52D").Total = oCONCEPTOS("52D").Cap1
            oCONCEPTOS("52D").Exento = 0.0#
            oCONCEPTOS("52D").Gravado = 0.0#
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    'Proposito		: Funcion para el calculo de los vales de despensa.
    '------------------------------------------------------------------------------------------------------------------------
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Captura Manual:Vales de Despensa
            If oCONCEPTOS("53").Capturado = True Then
                oCONCEPTOS("53").Total = oCONCEPTOS("53").Cap1
                oCONCEPTOS("45").Total = oCONCEPTOS("53").Cap1
            Else
                oCONCEPTOS("53").Total = oCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used only when captured, otherwise Total is left as is. Exento and Gravado are
    ''' zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("53A").Capturado = True Then oCONCEPTOS("53A").Total = oCONCEPTOS("53A").Cap1
            oCONCEPTOS("53A").Exento = 0.0#
            oCONCEPTOS("53A").Gravado = 0.0#
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B is written. Unlike 53A, Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("53B").Capturado = True Then oCONCEPTOS("53B").Total = oCONCEPTOS("53B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53C is written, and Exento and Gravado are left as they are.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("53C").Capturado = True Then oCONCEPTOS("53C").Total = oCONCEPTOS("53C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    'Proposito		: Funcion para el calculo de los vales de despensa.
    '------------------------------------------------------------------------------------------------------------------------
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If oCONCEPTOS("53D").Capturado = True Then
                oCONCEPTOS("53D").Total = oCONCEPTOS("53D").Cap1
            ElseIf oTRABAJADOR.ClaveCompania.Trim = "002" And oPERIODO.IsMesFin = True And (oTRABAJADOR.TipoFactor.Trim = "SPA" Or oTRABAJADOR.TipoFactor.Trim = "SNA" Or oTRABAJADOR.TipoFactor.Trim = "SMB") Then
                oCONCEPTOS("53D").Total = oCONCEPTOS("53").Total * 0.001
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 54 and 54A are always written together. A captured concept with Cap1 zero leaves both
    ''' untouched. Uncaptured, both copy 42's total, and payroll type 6 forces both to zero.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If oCONCEPTOS("54").Capturado = True Then
                If oCONCEPTOS("54").Cap1 <> 0.0# Then
                    oCONCEPTOS("54").Total = oCONCEPTOS("54").Cap1
                    oCONCEPTOS("54A").Total = oCONCEPTOS("54").Cap1
                End If
            Else
                oCONCEPTOS("54").Total = oCONCEPTOS("42").Total
                oCONCEPTOS("54A").Total = oCONCEPTOS("42").Total
                If oPERIODO.TipoNomina = 6 Then
                    oCONCEPTOS("54").Total = 0
                    oCONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54D is written, from Cap1. Otherwise its Total is kept.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("54D").Capturado = True Then oCONCEPTOS("54D").Total = oCONCEPTOS("54D").Cap1
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured 55 comes from CLS_CONCEPTO.CalculaPensionAlimenticia using the totals of PERC,
    ''' 51A, 52 and NOGR and the sum of 51, 51B and 51C. Those concepts must already hold this
    ''' period's values when this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If oCONCEPTOS("55").Capturado = True Then
                oCONCEPTOS("55").Total = oCONCEPTOS("55").Cap1
            Else
                Dim isr_total As Double = oCONCEPTOS("51").Total + oCONCEPTOS("51B").Total + oCONCEPTOS("51C").Total
                ' Loads the worker's basic kardex data on the worker object before the shared
                ' calculation is called.
                oTRABAJADOR.LoadKardexBasico()
                oCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTRABAJADOR.ClaveCompania, oTRABAJADOR.Clave, oPERIODO.TipoNomina, oPERIODO.Clave, oCONCEPTOS("PERC").Total, _
                                                                                isr_total, oCONCEPTOS("51A").Total, oCONCEPTOS("52").Total, 0.0#, 0.0#, 0.0#, _
                                                                                0.0#, 0.0#, 0.0#, oCONCEPTOS("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and value, with days counted either from
    ''' absence and disability rows since the credit start or from the period's paid-day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dcto_infonavit As Double
            Dim ValorSalarioMinimo As Double
            Dim dias_mes As Double
            Dim dias As Double
            Dim fsubsidio As Double = 0.0#
            Dim drs() As DataRow
            Dim actividad As String
            Dim km As Double
            Dim incTrabajadorPendiente As Integer = 0


            ' Workers with CategoriaFactor "C" use a 30-day month, others the real length of
            ' FechaInicial's month. Only the fixed-amount credit (type 2) uses this value.
            dias_mes = IIf(oTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(oPERIODO.FechaInicial.Year, oPERIODO.FechaInicial.Month))
            ' Same extra-day rule as d_52_Imss, but without the operacion check.
            If DateTime.DaysInMonth(oPERIODO.FechaInicial.Year, oPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                incTrabajadorPendiente = 1
            End If


            oCONCEPTO = mCONCEPTOS("56")

            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or zero.
            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0.0# Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0.0#
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                ' Types 1 and 4 are a percentage of integrated salary per day. Type 2 is a monthly
                ' amount prorated as ValorCredito / dias_mes x dias, e.g. 3000 / 30 x 15 = 1500.
                ' Type 3 multiplies a daily base by ValorCredito over a bimonthly span. Any other
                ' type leaves Total as it was.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        Dim str As String
                        Dim faltas_infonavit As Integer
                        Dim drF() As DataRow
                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per matching row: absences of tipo F, O, P, R or S and disabilities of
                        ' tipo I, M or T dated from FechaIniciaCredito to the period end. Dates
                        ' enter the filter as dd/MM/yyyy text. Example: 30 - (2 + 1) = 27, floored
                        ' at 0.
                        dias = oTRABAJADOR.DiasCalculoInfonavit
                        str = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        drF = gdtFALTAS.Select(str)
                        faltas_infonavit = drF.Length
                        str = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(oPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        drF = gdtINCAPACIDADES.Select(str)
                        faltas_infonavit += drF.Length
                        dias = dias - faltas_infonavit
                        If dias <= 0.0# Then dias = 0.0#
                    Else
                        ' Otherwise days are the sum of the DNOM, DVAC, DIASC, DPEND and SEPD
                        ' totals plus the extra day. DNOM includes any Cap1 that d_52_Imss added
                        ' to it.
                        dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        dias = dias + incTrabajadorPendiente
                    End If
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        'Creditos en VSM
                        Dim vsm As Double
                        Dim sbc_vsm As Double
                        ' Credits granted on or before the literal date look up their percentage
                        ' in a table. Later ones use ValorCredito itself as the percentage.
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            vsm = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' sbc_vsm expresses the integrated salary in multiples of the daily
                            ' base, e.g. 500 / 100 = 5.
                            sbc_vsm = mTRABAJADOR.SueldoIntegrado / vsm

                            ' Picks the row whose range holds sbc_vsm (lower bound exclusive,
                            ' upper inclusive). ValorCredito 20, 25 or 30 selects the column of
                            ' that name, and any other value is used directly. With no row
                            ' fsubsidio stays 0, giving a zero total.
                            drs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbc_vsm & " AND Rango_superior >= " & sbc_vsm)
                            If drs.Length > 0 Then
                                If mTRABAJADOR.ValorCredito = 20.0# Then
                                    fsubsidio = drs(0)("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25.0# Then
                                    fsubsidio = drs(0)("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30.0# Then
                                    fsubsidio = drs(0)("30%")
                                Else
                                    fsubsidio = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            fsubsidio = mTRABAJADOR.ValorCredito
                        End If
                        ' Percentage applied to salary times days, e.g. 20 x (500 x 15) / 100 =
                        ' 1500.
                        oCONCEPTO.Total = (fsubsidio * (mTRABAJADOR.SueldoIntegrado * dias)) / 100
                        dcto_infonavit = mTRABAJADOR.SueldoIntegrado
                        km = fsubsidio / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        'Creditos en Pesos
                        oCONCEPTO.Total = mTRABAJADOR.ValorCredito / dias_mes * dias
                        dcto_infonavit = mTRABAJADOR.ValorCredito / 30.0#
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ' A positive FactorSubcidio replaces the daily base. The monthly amount is
                        ' doubled and spread over Dias_Bim, e.g. 100 x 30 x 2 / 61 x 15 is about
                        ' 1475.41.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim sub_per As Double = gPARAMS02.FactorSubcidio
                            oCONCEPTO.Total = ((sub_per * mTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim) * dias
                            dcto_infonavit = (sub_per * mTRABAJADOR.ValorCredito / 30.0#)
                        Else
                            ValorSalarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            oCONCEPTO.Total = ((ValorSalarioMinimo * mTRABAJADOR.ValorCredito * 2) / oPERIODO.Dias_Bim) * dias
                            dcto_infonavit = (ValorSalarioMinimo * mTRABAJADOR.ValorCredito / 30.0#)
                        End If
                    End If
                End If
            Else
                ' Tipo_mov_infonavit equal to 1 zeroes the deduction, even when a credit type is
                ' set.
                oCONCEPTO.Total = 0.0#
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 56B is written, from Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("56B").Capturado = True Then oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. When all
    ''' three are zero, Total keeps its previous value, unlike 56, which sets 0 in that case.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("56A").Cap1 <> 0.0# Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap1
            ElseIf oCONCEPTOS("56A").Cap2 <> 0.0# Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap2
            ElseIf oCONCEPTOS("56A").Cap3 <> 0.0# Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
