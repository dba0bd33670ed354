' Computes payroll deduction concepts 52 through 55 by reading and writing entries of a shared
' concept collection keyed by code, so one function's result is another's input. Each function
' first checks whether the concept was captured by hand; if so the captured amount wins, otherwise
' a total is derived from other concepts or, for 52, from the worker's integrated salary, worked
' days and the newest IMSS rate row. Order of calls matters: 52 must run before 52A and 55, 53
' before 53D, and concept 42 must be ready before 54. Exceptions are shown in a message box, and
' the calculation carries on.
Imports Espirit
Imports System.Math
Imports System.IO.FileStream
Imports System.Double


Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DATOS
Imports LORVAVEX.ESPIRIT.Calculo.MOD_CALCULO
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO


#Region "PERCEPCIONES IMSS"

    ''' <summary>
    ''' Builds the employer IMSS amount for concept 52 as a sum of five branches (surplus over three
    ''' daily units, cash benefit, the GMP branch and two capped branches). Each branch multiplies a
    ''' daily base by a rate percentage and by its own day count. It also writes the two capped
    ''' branches into 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _mTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim _mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The daily unit is the UMA when concept 52 is flagged "SI" and the minimum wage
            ' otherwise, and it drives the surplus threshold and both salary caps below.
            Dim ValorUMA As Double = IIf(_mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorUMAGdl As Double = IIf(_mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Days in the month of the period start, used only to test for a 31-day month in the
            ' extra-day rule.
            Dim mDiasMeses As Integer
            '-------------------------------------------------------------------
            mDiasMeses = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAus As Integer
            Dim DiasIncap As Integer
            'IF DIAS FALTA*******************************************

            DiasAus = _mManuales.Item("DAUS").AcumuladoMensual
            ' Monthly accumulated absences net of incapacity-type days (DINCAP, DIASM, DIAST).
            DiasAus = DiasAus - ((_mManuales.Item("DINCAP").AcumuladoMensual + _mManuales.Item("DIASM").AcumuladoMensual + _mManuales.Item("DIAST").AcumuladoMensual))

            If DiasIncap >= 7 Then
                DiasAus = DiasAus - 7
            Else
                DiasAus = 0
            End If

            Dim ausDm As Integer

            ausDm = _mCONCEPTOS.Item("DAUS").Total
            ' Current-period absences net of the same incapacity days, e.g. DAUS 3 and DINCAP 1
            ' give ausDm 2.
            ausDm = ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)

            Dim DiasAusentes As Integer = DiasAus + ausDm

            DiasAusentes = IIf(DiasAusentes < 0, 0, DiasAusentes)

            Dim DiasImplicitos As Integer
            ' Base days for the period are the current and pending days together, and they are the
            ' starting point for every day count below.
            DiasImplicitos = _mCONCEPTOS.Item("DVIG").Total + _mCONCEPTOS.Item("DPEND").Total

            Dim CtrlPagoConfianza As Integer = 0

            ' Adds one day for 31-day months at month end on Q or M periods, for factor category
            ' "C" workers in a normal run ("N") when the global flag is on. VB And does not
            ' short-circuit, so every operand is evaluated.
            If mDiasMeses = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And _mTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                CtrlPagoConfianza = 1
            End If
            '------------------------------------------------------------------
            Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("52")

            ' With DVIG 15, DPEND 0 and the extra day, the base becomes 16.
            DiasImplicitos = DiasImplicitos + CtrlPagoConfianza

            ' The first three day counts subtract only the incapacity-type days. With base 15 and
            ' DINCAP 1 they give 14.
            Dim DiasTrabajadoMaternidad As Integer = DiasImplicitos - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)
            Dim DiasTrabajadoMaternidadPTU As Integer = DiasImplicitos - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)
            Dim DiasTrabajadoMaternidadIMSSGTV As Integer = DiasImplicitos - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)
            ' These two also subtract ausDm, which already excludes incapacity days, so the net
            ' effect is base minus raw DAUS: 15 - 2 - 1 = 12 = 15 - 3.
            Dim DiasTrabajadoMaternidadIMSSEGM As Integer = DiasImplicitos - ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)
            Dim DiasTrabajadoMaternidadIMSSInval As Integer = DiasImplicitos - ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)

            ' Negative day counts are floored at zero so a branch can contribute nothing but never
            ' a negative amount.
            DiasTrabajadoMaternidad = IIf(DiasTrabajadoMaternidad < 0, 0, DiasTrabajadoMaternidad)
            DiasTrabajadoMaternidadPTU = IIf(DiasTrabajadoMaternidadPTU < 0, 0, DiasTrabajadoMaternidadPTU)
            DiasTrabajadoMaternidadIMSSGTV = IIf(DiasTrabajadoMaternidadIMSSGTV < 0, 0, DiasTrabajadoMaternidadIMSSGTV)
            DiasTrabajadoMaternidadIMSSEGM = IIf(DiasTrabajadoMaternidadIMSSEGM < 0, 0, DiasTrabajadoMaternidadIMSSEGM)
            DiasTrabajadoMaternidadIMSSInval = IIf(DiasTrabajadoMaternidadIMSSInval < 0, 0, DiasTrabajadoMaternidadIMSSInval)

            ' Captured amounts take precedence in the order Cap1, Cap2, Cap3, and all three at
            ' zero force a total of 0.
            If mCPT.Capturado Then
                If mCPT.Cap1 <> 0 Then
                    mCPT.Total = mCPT.Cap1
                    ' Only a Cap1 capture is also added to DNOM. Cap2 and Cap3 leave DNOM
                    ' unchanged.
                    mCONCEPTOS("DNOM").Total += mCPT.Cap1
                ElseIf mCPT.Cap2 <> 0 Then
                    mCPT.Total = mCPT.Cap2
                ElseIf mCPT.Cap3 <> 0 Then
                    mCPT.Total = mCPT.Cap3
                Else
                    mCPT.Total = 0
                End If

            Else

                ' Workers below the minimum wage times 1.0452 pay no employer share here, e.g. a
                ' minimum of 200 gives a 209.04 threshold, so a daily wage of 205 sets 52 to 0 and
                ' leaves 52A as it was.
                If _mTrabajador.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    _mCONCEPTOS.Item("52").Total = 0
                    Exit Function
                End If

                Dim Vacasion As Double = _mCONCEPTOS.Item("DVAC").Total
                Dim VTotAcum As Double = _mCONCEPTOS.Item("30").Total
                Dim FactorVacas As Double = ((Vacasion * _mCONCEPTOS.Item("21").Total) + VTotAcum) / 365

                Dim Perc As Double = (_mCONCEPTOS.Item("10").Total _
                                   + _mCONCEPTOS.Item("19").Total _
                                   + _mCONCEPTOS.Item("18").Total _
                                   + _mCONCEPTOS.Item("17").Total _
                                   + _mCONCEPTOS.Item("45").Total _
                                   ) / DiasImplicitos

                'BUSCAR LOS PORCENTAJES 
                Dim r() As System.Data.DataRow
                Dim p As System.Data.DataRow
                Dim Cpt As Double = 0
                Dim Pdt As Double = 0
                Dim Crpt As Double = 0
                Dim Ivt As Double = 0
                Dim Cvt As Double = 0
                ' Declared Integer, so the cap multipliers read from the table are converted to
                ' whole numbers on assignment.
                Dim Cvst As Integer = 0
                Dim Ivst As Integer = 0

                ' Takes the rate row with the latest FECHA not after the current date, since the
                ' rows are sorted descending and the first is used.
                r = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                ' With no matching row every rate stays 0, and so does every branch amount.
                If r.Length > 0 Then
                    p = r(0)
                    Cpt = IIf(Not IsDBNull(p.Item("cpt")), p.Item("cpt"), 0)
                    Pdt = IIf(Not IsDBNull(p.Item("pdt")), p.Item("pdt"), 0)
                    Crpt = IIf(Not IsDBNull(p.Item("crpt")), p.Item("crpt"), 0)
                    Ivt = IIf(Not IsDBNull(p.Item("ivt")), p.Item("ivt"), 0)
                    Cvt = IIf(Not IsDBNull(p.Item("cvt")), p.Item("cvt"), 0)
                    Cvst = IIf(Not IsDBNull(p.Item("cvst")), p.Item("cvst"), 0)
                    Ivst = IIf(Not IsDBNull(p.Item("ivst")), p.Item("ivst"), 0)

                End If

                Dim Prestacion As Double = _mTrabajador.SueldoIntegrado
                ' Only the part of integrated salary above three daily units is charged, e.g. (500
                ' - 300) * 1.1 / 100 * 15 days = 33, and a salary under the threshold is floored
                ' to 0.
                Dim ExcedenteSMDF_Patron As Double = (Prestacion - (ValorUMA * 3)) * (Cpt / 100) * DiasTrabajadoMaternidad
                If ExcedenteSMDF_Patron < 0 Then ExcedenteSMDF_Patron = 0
                Dim PrestacionDinero_Patron As Double = ((Prestacion) * (Pdt / 100)) * DiasTrabajadoMaternidadPTU
                Dim GMP_Patron As Double = ((Prestacion) * (Crpt / 100)) * DiasTrabajadoMaternidadIMSSGTV
                Dim IVCM_SDIUSM_Patron As Double
                ' The base is capped at Ivst daily units, e.g. Ivst 25 and unit 100 cap it at
                ' 2500, so a salary of 500 is used as is. The next block caps with Cvst the same
                ' way.
                If _mTrabajador.SueldoIntegrado >= (Ivst * ValorUMA) Then
                    IVCM_SDIUSM_Patron = (ValorUMA * Ivst) * (Ivt / 100) * DiasTrabajadoMaternidadIMSSEGM
                Else
                    IVCM_SDIUSM_Patron = (_mTrabajador.SueldoIntegrado) * (Ivt / 100) * DiasTrabajadoMaternidadIMSSEGM
                End If
                Dim IVCM_SDIUSM_Patron_SMR As Double
                If _mTrabajador.SueldoIntegrado >= (Cvst * ValorUMA) Then
                    IVCM_SDIUSM_Patron_SMR = (ValorUMA * Cvst) * (Cvt / 100) * DiasTrabajadoMaternidadIMSSInval
                Else
                    IVCM_SDIUSM_Patron_SMR = (_mTrabajador.SueldoIntegrado) * (Cvt / 100) * DiasTrabajadoMaternidadIMSSInval
                End If

                If ExcedenteSMDF_Patron < 0 Then ExcedenteSMDF_Patron = 0

                ' Concept 52 is the sum of all five branches, each computed with its own day
                ' count.
                _mCONCEPTOS.Item("52").Total = ExcedenteSMDF_Patron + PrestacionDinero_Patron + GMP_Patron + IVCM_SDIUSM_Patron + IVCM_SDIUSM_Patron_SMR

                ' 52A holds just the two capped branches, which d_52A_IMSS_CESENTIA_VEJEZ_ keeps
                ' unless a capture replaces it.
                _mCONCEPTOS.Item("52A").Total = IVCM_SDIUSM_Patron + IVCM_SDIUSM_Patron_SMR

            End If

        Catch ex As Exception
            ' The function returns Nothing on every path; errors only show a message and leave any
            ' totals already written.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the same day counts as d_52_Imss, with a different extra-day rule and different
    ''' ausDm handling, and then applies the captured override for concept 52.
    ''' </summary>
    Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim _mCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _mTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim _mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim ValorUMA As Double = IIf(_mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorUMAGdl As Double = IIf(_mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasMeses As Integer

            mDiasMeses = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAus As Integer
            Dim DiasIncap As Integer
            'IF DIAS FALTA*******************************************

            DiasAus = _mManuales.Item("DAUS").AcumuladoMensual
            DiasAus = DiasAus - ((_mManuales.Item("DINCAP").AcumuladoMensual + _mManuales.Item("DIASM").AcumuladoMensual + _mManuales.Item("DIAST").AcumuladoMensual))

            If DiasIncap >= 7 Then
                DiasAus = DiasAus - 7
            Else
                DiasAus = 0
            End If

            Dim ausDm As Integer

            ausDm = _mCONCEPTOS.Item("DAUS").Total
            ausDm = ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total)

            Dim DiasAusentes As Integer = DiasAus + ausDm

            DiasAusentes = IIf(DiasAusentes < 0, 0, DiasAusentes)

            Dim DiasImplicitos As Integer
            DiasImplicitos = _mCONCEPTOS.Item("DVIG").Total + _mCONCEPTOS.Item("DPEND").Total

            Dim CtrlPagoConfianza As Integer = 0

            ' Unlike d_52_Imss, the extra day is limited to Q periods, keys on the trimmed first
            ' letter of TipoTrabajador, and has no run-type check.
            If mDiasMeses = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(_mTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                CtrlPagoConfianza = 1
            End If
            '------------------------------------------------------------------
            Dim mCPT As CLS_CONCEPTO = mCONCEPTOS("52")

            ' These three add ausDm back, so with base 15, DAUS 3 and DINCAP 1 they give 15 + 2 -
            ' 1 = 16 before the extra day.
            Dim DiasTrabajadoMaternidad As Integer = DiasImplicitos + ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total) + CtrlPagoConfianza
            Dim DiasTrabajadoMaternidadPTU As Integer = DiasImplicitos + ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total) + CtrlPagoConfianza
            Dim DiasTrabajadoMaternidadIMSSGTV As Integer = DiasImplicitos + ausDm - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total) + CtrlPagoConfianza
            ' These two drop ausDm and subtract only the incapacity-type days.
            Dim DiasTrabajadoMaternidadIMSSEGM As Integer = DiasImplicitos - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total) + CtrlPagoConfianza
            Dim DiasTrabajadoMaternidadIMSSInval As Integer = DiasImplicitos - (_mCONCEPTOS.Item("DINCAP").Total + _mCONCEPTOS.Item("DIASM").Total + _mCONCEPTOS.Item("DIAST").Total) + CtrlPagoConfianza

            DiasTrabajadoMaternidad = IIf(DiasTrabajadoMaternidad < 0, 0, DiasTrabajadoMaternidad)
            DiasTrabajadoMaternidadPTU = IIf(DiasTrabajadoMaternidadPTU < 0, 0, DiasTrabajadoMaternidadPTU)
            DiasTrabajadoMaternidadIMSSGTV = IIf(DiasTrabajadoMaternidadIMSSGTV < 0, 0, DiasTrabajadoMaternidadIMSSGTV)
            DiasTrabajadoMaternidadIMSSEGM = IIf(DiasTrabajadoMaternidadIMSSEGM < 0, 0, DiasTrabajadoMaternidadIMSSEGM)
            DiasTrabajadoMaternidadIMSSInval = IIf(DiasTrabajadoMaternidadIMSSInval < 0, 0, DiasTrabajadoMaternidadIMSSInval)

            ' Same capture precedence and DNOM rule as in d_52_Imss.
            If mCPT.Capturado Then
                If mCPT.Cap1 <> 0 Then
                    mCPT.Total = mCPT.Cap1
                    mCONCEPTOS("DNOM").Total += mCPT.Cap1
                ElseIf mCPT.Cap2 <> 0 Then
                    mCPT.Total = mCPT.Cap2
                ElseIf mCPT.Cap3 <> 0 Then
                    mCPT.Total = mCPT.Cap3
                Else
                    mCPT.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture replaces the 52A split written by d_52_Imss, and otherwise that value is kept.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                ' Exempt and taxable parts are zeroed whether or not the amount was captured.
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 52D only takes a captured Cap1; without a capture its total is left as it was, and its
    ''' exempt and taxable parts are still zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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


#End Region

#Region "d_PERCEPCIONES"

    ''' <summary>
    ''' Keeps 53 and 45 in step: a capture overwrites both, and otherwise 53 mirrors whatever 45
    ''' already holds.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' Captured Cap1 becomes the total, and exempt and taxable are cleared in both cases.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Only a capture changes this total, and its exempt and taxable parts are not touched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same capture-only rule as 53B.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Without a capture 53D is one thousandth of 53, e.g. 53 of 1000 gives 1, so 53 must already
    ''' be final.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps 54 and 54A equal, taking the captured Cap1 or else the total of concept 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                If .Item("54").Capturado Then
                    ' A capture whose Cap1 is zero leaves both totals untouched rather than
                    ' clearing them.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else


                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Payroll type 6 overrides the copy from 42 and zeroes both concepts.
                    If mPer.TipoNomina = 6 Then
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
    ''' Only a capture changes 54D, and an uncaptured total is left as it was.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Without a capture, alimony comes from CLS_CONCEPTO.CalculaPensionAlimenticia using the
    ''' perceptions total, other deductions, 51A, the IMSS amount in 52 and NOGR, so these must be
    ''' final first.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim OtrasDeducciones As Double

                    ' Concepts 51, 51B and 51C are passed together as one other-deductions amount.
                    OtrasDeducciones = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    mTRABAJADOR.LoadKardexBasico()
                    ' LoadKardexBasico runs on the same worker just before, and the six zero
                    ' arguments are passed as literal values.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, .Item("PERC").Total, OtrasDeducciones, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


#End Region


End Class
