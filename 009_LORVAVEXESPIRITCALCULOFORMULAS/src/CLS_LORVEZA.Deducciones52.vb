' Computes the worker's IMSS deduction (concept "52") for one payroll period and writes it into
' the shared concept collection, setting "52A" to 0 on the calculated paths. Captured amounts take
' priority, and a zero "DVIG" total yields 0. Otherwise the code picks one path: a movement inside
' the period (two salary segments), the last "R" movement, the last "A" movement, or no movement.
' Each path reads rates from the newest dbPORCIMSS row at or before the period end and takes day
' counts from "DAUS" and "DINC", so those concepts must already be computed. A final check zeroes
' the result when the daily wage does not exceed the worker's minimum wage.
Option Explicit On
Imports System.Data
Imports System.Math

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO


#Region "CONCEPTOS"

#Region "52 Cuotas IMSS"
    ''' <summary>
    ''' Results go only into mCONCEPTOS.Item("52").Total and Item("52A").Total. The method reads the
    ''' totals of DVIG, DAUS, DINC, DVAC and other concepts from the same collection, so the
    ''' concepts it reads must be calculated before it runs.
    ''' </summary>
    Public Overridable Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mRow As DataRow()
        Dim mDiasPeriodo As Integer
        ' In the in-period movement path, DVIG is split into two counts: mDiasAplicados is priced
        ' at the previous integrated salary, and mDiasVigentes at the current one.
        Dim mDiasVigentes As Double
        Dim mDiasAplicados As Double
        Dim mCuotaIntegrado As Double
        Dim mSueldoIntegrado As Double
        Dim mExcedentePatron As Double
        Dim mExcedenteTrabajador As Double
        Dim mBase As Double
        ' Multiples of the minimum wage that cap the salary base for the two capped parts. They
        ' are Integer, so a fractional value read from the rates row is rounded when stored.
        Dim mCVeces As Integer
        Dim mIVeces As Integer
        Dim mRowPorcImss As DataRow
        ' The last movement of type "R" up to the period end. When it is Nothing, the code falls
        ' through to the "A" movement.
        Dim mUltimoMovimiento As DataRow
        Dim mUltimoMovimientoAct As DataRow

        ' Any exception is caught below and shown in a message box without being rethrown, so
        ' totals keep whatever was assigned before the failure.
        Try
            Dim mApP As Double
            Dim mSymmtroP As Double
            Dim mSymmtroO As Double

            Dim nDiasPeri As Integer
            Dim nDiasVigen As Integer

            Dim dObjeto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPREIODO As CLS_PERIODO = mPERIODO
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            ' mSalarioMin is a single global value used for the three-minimum-wage threshold and
            ' the caps. It differs from mSmm, which is per worker and period and is used only in
            ' the final zero check.
            Dim mSalarioMin As Double = gPARAMS02.SalarioMinimoDf
            Dim mSmm As Double
            Dim mPccuota As Double
            Dim mPdinero As Double
            Dim mApPtr As Double
            Dim mApOb As Double
            Dim mSymmP As Double
            Dim mExcAct As Double
            Dim mExcedente As Double

            ' mSmm is read before any branch runs and is used only in the last check. If the daily
            ' wage is at or below it, every path ends with 0.
            mSmm = CDbl(GetSalarioMinimo_(mTRABAJ, mPREIODO))
            ' Both movements are looked up before branching, but they are only consulted when the
            ' captured, DVIG and in-period-movement conditions did not apply.
            mUltimoMovimiento = mTRABAJADOR.GetUltimoMovimiento(mPERIODO.FechaFinal, "R")
            mUltimoMovimientoAct = mTRABAJADOR.GetUltimoMovimiento(mPERIODO.FechaFinal, "A")

            ' A captured value overrides the calculation: the first nonzero of Cap1, Cap2, Cap3
            ' wins. For example, Cap1=0, Cap2=150, Cap3=80 gives 150. 52A is not touched here, and
            ' the final minimum-wage check can still zero the result.
            If mCONCEPTOS.Item("52").Capturado = True Then
                If mCONCEPTOS.Item("52").Cap1 <> 0 Then
                    mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap1
                ElseIf mCONCEPTOS.Item("52").Cap2 <> 0 Then
                    mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap2
                ElseIf mCONCEPTOS.Item("52").Cap3 <> 0 Then
                    mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap3
                Else
                    mCONCEPTOS.Item("52").Total = 0
                End If
            ElseIf mCONCEPTOS.Item("DVIG").Total = 0 Then
                mCONCEPTOS.Item("52").Total = 0
            ElseIf mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                ' For example, DVIG=15 and DiasMovimiento=6 give 9 days at the previous integrated
                ' salary and 6 days at the current one.
                mDiasAplicados = mCONCEPTOS.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento
                mDiasVigentes = mTRABAJADOR.DiasMovimiento

                mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                ' uSI is the previous integrated salary and is the base for all parts of the first
                ' segment.
                Dim uSI As Double = mTRABAJADOR.SalarioIntegradoAnterior

                'obtener el setup de los porcentajes para deducir al trabajador
                mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                ' The row taken is the newest one with FECHA at or before the period end
                ' date. With no such row the rates keep their
                ' previous values, which are 0 before any load, so every part of 52 comes out
                ' 0.
                If mRow.Length > 0 Then
                    mRowPorcImss = mRow(0)
                    ' IIf evaluates both of its arms, which is harmless here because both only
                    ' read the row. A DBNull column becomes 0, which makes the part that uses that
                    ' rate 0.
                    mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                    mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                    mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                    mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                    mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                    mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                    mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                End If

                ' mDiasPeriodo is Integer, so the Double day count is rounded. In this path the
                ' first three parts multiply by these days plus DAUS, and the capped parts use
                ' these days alone.
                mDiasPeriodo = mDiasAplicados
                nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                nDiasPeri = mCONCEPTOS.Item("DINC").Total

                ' Only the part of the salary above three minimum wages is charged at cpt percent.
                ' For example, uSI=1000, min=250, cpt=0.4 and 9 days give (1000-750)*0.004*9 = 9.
                ' If uSI=500, the product is negative and is clamped to 0.
                mExcedenteTrabajador = ((uSI - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo + nDiasVigen)
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                ' pdt percent is applied to the full previous integrated salary, with no threshold
                ' or cap.
                mBase = uSI * (mPdinero / 100) * (mDiasPeriodo + nDiasVigen)

                mApP = uSI * (mApPtr / 100) * (mDiasPeriodo + nDiasVigen)

                ' The capped base is the smaller of the salary and mIVeces minimum wages. For
                ' example, ivst=25 and min=250 cap the base at 6250, so a salary of 7000 is
                ' charged on 6250. When equal, the cap branch gives the same value.
                If mTRABAJADOR.SalarioIntegradoAnterior >= (mIVeces * mSalarioMin) Then
                    mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * mDiasPeriodo
                Else
                    mSymmtroP = (mTRABAJADOR.SalarioIntegradoAnterior) * (mApOb / 100) * mDiasPeriodo
                End If
                ' Same capping as above, using cvst as the multiple and cvt as the rate.
                If mTRABAJADOR.SalarioIntegradoAnterior >= (mCVeces * mSalarioMin) Then
                    mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * mDiasPeriodo
                Else
                    mSymmtroO = (mTRABAJADOR.SalarioIntegradoAnterior) * (mSymmP / 100) * mDiasPeriodo
                End If
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                ' Sum of the five parts for the first segment, held until the second segment is
                ' added.
                mExcAct = (mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO)


                mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado


                ' The filter is unchanged from the first query, so this returns the same row and
                ' the rates match the first segment.
                mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If mRow.Length > 0 Then
                    mRowPorcImss = mRow(0)
                    mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                    mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                    mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                    mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                    mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                    mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                    mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                End If

                ' The second segment uses the days since the movement. DAUS is again added to the
                ' first three parts, so those days count in both segments.
                mDiasPeriodo = mDiasVigentes
                nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                nDiasPeri = mCONCEPTOS.Item("DINC").Total

                ' Same excess formula as the first segment, but based on the current
                ' SueldoIntegrado instead of the previous salary.
                mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo + nDiasVigen)
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo + nDiasVigen)

                mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo + nDiasVigen)

                ' The cap comparison uses the current integrated salary, matching the base used
                ' for this segment.
                If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                    mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * mDiasPeriodo
                Else
                    mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * mDiasPeriodo
                End If
                If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                    mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * mDiasPeriodo
                Else
                    mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * mDiasPeriodo
                End If
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                mExcedente = (mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO)


                mCONCEPTOS.Item("52A").Total = 0
                ' 52 is the sum of both segments. For example, 9 days at the old salary plus 6 at
                ' the new one each contribute their own five parts.
                mCONCEPTOS.Item("52").Total = mExcAct + mExcedente

            ElseIf mUltimoMovimiento IsNot Nothing Then
                ' The movement date lies inside the period, so the days are counted from the hire
                ' date to the period end. The movement date itself is not used for the count.
                If mUltimoMovimiento.Item("fecha_movimiento") <= mPERIODO.FechaFinal And mUltimoMovimiento.Item("fecha_movimiento") >= mPERIODO.FechaInicial Then
                    mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                    mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                    'obtener el setup de los porcentajes para deducir al trabajador
                    mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRow.Length > 0 Then
                        mRowPorcImss = mRow(0)
                        mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                        mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                        mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                        mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                        mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                        mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                        mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                    End If
                    ' DateDiff counts boundaries crossed, so +1 makes both ends inclusive. For
                    ' example, hire on the 10th and period end on the 15th give 5+1 = 6 days.
                    mDiasPeriodo = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                    nDiasPeri = mCONCEPTOS.Item("DINC").Total


                    ' Outside the movement-split path, DINC days are subtracted for the first
                    ' three parts instead of adding DAUS. For example, 6 days with DINC=1 gives 5.
                    mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo - nDiasPeri)
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If
                    ' pdt percent on the full current integrated salary, using the same
                    ' days-minus-DINC count.
                    mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo - nDiasPeri)

                    mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo - nDiasPeri)
                    If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                        ' The capped parts subtract both DAUS and DINC. For example, 15 days with
                        ' DAUS=2 and DINC=1 gives 12 days here, while the other three parts use
                        ' 14.
                        mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                        mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If

                    ' The single-segment total replaces 52, and 52A is reset right after.
                    mCONCEPTOS.Item("52").Total = mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO
                    mCONCEPTOS.Item("52A").Total = 0
                Else
                    mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                    mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                    'obtener el setup de los porcentajes para deducir al trabajador
                    mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRow.Length > 0 Then
                        mRowPorcImss = mRow(0)
                        mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                        mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                        mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                        mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                        mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                        mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                        mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                    End If
                    ' Full period length. Days are no longer counted from the hire date.
                    mDiasPeriodo = mPERIODO.Dias
                    nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                    nDiasPeri = mCONCEPTOS.Item("DINC").Total


                    ' Same excess formula over full-period days less DINC. If the salary is below
                    ' three minimum wages, this part is clamped to 0.
                    mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo - nDiasPeri)
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If
                    mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo - nDiasPeri)

                    mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo - nDiasPeri)
                    If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                        mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                        mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If

                    mCONCEPTOS.Item("52").Total = mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO
                    mCONCEPTOS.Item("52A").Total = 0
                End If
            ElseIf mUltimoMovimientoAct IsNot Nothing Then
                ' The "A" movement date is inside the period, so days run from the hire date to
                ' the period end inclusive, as in the "R" path.
                If mUltimoMovimientoAct.Item("fecha_movimiento") <= mPERIODO.FechaFinal And mUltimoMovimientoAct.Item("fecha_movimiento") >= mPERIODO.FechaInicial Then
                    mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                    mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                    'obtener el setup de los porcentajes para deducir al trabajador
                    mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRow.Length > 0 Then
                        mRowPorcImss = mRow(0)
                        mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                        mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                        mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                        mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                        mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                        mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                        mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                    End If
                    ' DateDiff+1 again gives an inclusive count. If FechaIngreso is after the
                    ' period end, the count is zero or negative, which makes the day-based parts
                    ' non-positive.
                    mDiasPeriodo = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                    nDiasPeri = mCONCEPTOS.Item("DINC").Total


                    mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo - nDiasPeri)
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If
                    mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo - nDiasPeri)

                    mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo - nDiasPeri)
                    If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                        mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                        mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If

                    mCONCEPTOS.Item("52").Total = mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO
                    mCONCEPTOS.Item("52A").Total = 0
                Else
                    mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                    mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                    'obtener el setup de los porcentajes para deducir al trabajador
                    mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRow.Length > 0 Then
                        mRowPorcImss = mRow(0)
                        mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                        mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                        mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                        mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                        mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                        mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                        mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                    End If
                    mDiasPeriodo = mPERIODO.Dias
                    nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                    nDiasPeri = mCONCEPTOS.Item("DINC").Total


                    mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo - nDiasPeri)
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If
                    mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo - nDiasPeri)

                    mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo - nDiasPeri)
                    If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                        mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                        mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    Else
                        mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                    End If
                    If mExcedenteTrabajador < 0 Then
                        mExcedenteTrabajador = 0
                    End If

                    mCONCEPTOS.Item("52").Total = mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO
                    mCONCEPTOS.Item("52A").Total = 0
                End If
            Else
                mCuotaIntegrado = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                mExcedentePatron = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados
                mSueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                'obtener el setup de los porcentajes para deducir al trabajador
                mRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If mRow.Length > 0 Then
                    mRowPorcImss = mRow(0)
                    mPccuota = IIf(Not IsDBNull(mRowPorcImss.Item("cpt")), mRowPorcImss.Item("cpt"), 0)
                    mPdinero = IIf(Not IsDBNull(mRowPorcImss.Item("pdt")), mRowPorcImss.Item("pdt"), 0)
                    mApPtr = IIf(Not IsDBNull(mRowPorcImss.Item("crpt")), mRowPorcImss.Item("crpt"), 0)
                    mApOb = IIf(Not IsDBNull(mRowPorcImss.Item("ivt")), mRowPorcImss.Item("ivt"), 0)
                    mSymmP = IIf(Not IsDBNull(mRowPorcImss.Item("cvt")), mRowPorcImss.Item("cvt"), 0)
                    mCVeces = IIf(Not IsDBNull(mRowPorcImss.Item("cvst")), mRowPorcImss.Item("cvst"), 0)
                    mIVeces = IIf(Not IsDBNull(mRowPorcImss.Item("ivst")), mRowPorcImss.Item("ivst"), 0)
                End If
                mDiasPeriodo = mPERIODO.Dias
                nDiasVigen = mCONCEPTOS.Item("DAUS").Total
                nDiasPeri = mCONCEPTOS.Item("DINC").Total


                ' Excess over three minimum wages at cpt percent for period days less DINC. For
                ' example, 15 days with DINC=0 and an excess of 250 at 0.4% gives 15.
                mExcedenteTrabajador = ((mSueldoIntegrado - (mSalarioMin * 3)) * (mPccuota / 100)) * (mDiasPeriodo - nDiasPeri)
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                mBase = mSueldoIntegrado * (mPdinero / 100) * (mDiasPeriodo - nDiasPeri)

                mApP = mSueldoIntegrado * (mApPtr / 100) * (mDiasPeriodo - nDiasPeri)
                If mTRABAJADOR.SueldoIntegrado >= (mIVeces * mSalarioMin) Then
                    mSymmtroP = (mSalarioMin * mIVeces) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                Else
                    mSymmtroP = (mTRABAJADOR.SueldoIntegrado) * (mApOb / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                End If
                If mTRABAJADOR.SueldoIntegrado >= (mCVeces * mSalarioMin) Then
                    mSymmtroO = (mSalarioMin * mCVeces) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                Else
                    mSymmtroO = (mTRABAJADOR.SueldoIntegrado) * (mSymmP / 100) * (mDiasPeriodo - nDiasVigen - nDiasPeri)
                End If
                If mExcedenteTrabajador < 0 Then
                    mExcedenteTrabajador = 0
                End If
                ' Sum of the five parts for the no-movement path; 52A is reset below.
                mCONCEPTOS.Item("52").Total = mExcedenteTrabajador + mBase + mApP + mSymmtroP + mSymmtroO
                mCONCEPTOS.Item("52A").Total = 0
            End If

            ' Runs after whichever branch ran, unless an exception was raised, and overrides even
            ' captured amounts. For example, SueldoDiario=248 with mSmm=248.93 sets both 52 and
            ' 52A to 0.
            If mTRABAJADOR.SueldoDiario <= mSmm Then
                mCONCEPTOS.Item("52").Total = 0
                mCONCEPTOS.Item("52A").Total = 0
            End If

        Catch ex As Exception
            ' The message is prefixed with the method name. After it is shown, execution returns
            ' to the caller with totals as they stood at the failure.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

End Class
