' Computes the deduction concepts 51B through 56A for one worker in one period. Each routine reads
' and writes Total, and sometimes Cap3 or Saldo, on entries of the shared concept collection keyed
' by string codes. Most routines first honour a manually captured value, usually the first nonzero
' of Cap1, Cap2 and Cap3. Only when no value is captured do they derive the amount from worker
' data, period dates, monthly accumulations, balances or global rate tables. Several read totals
' such as 30, 21, 42, 45, PERC, 51 and 52 that other routines fill, and d_53 and d_54 also write
' back into 45 and 54A. Each routine catches its own errors and shows them in a message box, and
' totals already written stay in place.
Imports System.Math
Imports Espiritt.Contabilidad
Imports Espiritt.Publicas
Imports Espiritt.Gui
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds 51B as the sum of two independent marginal-tax pieces, one from concept 30 and one
    ''' from concept 21. Each piece applies only when that concept's Reglamento is 86. For a piece,
    ''' the taxable amount (Total minus its EX total) is scaled to a monthly slice and taxed on top
    ''' of a 30-day base salary. The extra tax divided by the slice gives a rate, and that rate is
    ''' applied to the whole taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mOrdinariasSinExento As Double, mOrdinariasSinEXVR As Double
        Dim mExentoSinVR As Double, mVrSinExento As Double
        Dim mImporte51xx As Double, mImporte51D As Double
        Dim mImpuestoTOTAL As New CLS_IMPUESTOS
        Dim mImpuestoSinEXENTO As New CLS_IMPUESTOS
        Dim mImpuesto51D As New CLS_IMPUESTOS
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mINT2 As Integer
        Dim mDIFERENCIA As Double
        Dim mFactorTotal As Double
        Dim mTotal_ISPT As Double
        Dim mDiferencia_ISPT As Double
        Try

            pConceptos = mCONCEPTOS

            ' The fixed 30 is used for both the base salary and the slice scaling, whatever the
            ' period's calendar length.
            mINT2 = 30

            mDIFERENCIA = mTRABAJADOR.SueldoDiario * mINT2

            '                                Total Sueldo Ordinario 30
            mImpuestoTOTAL.CalculoReglamento113SinSubsEmp_(mDIFERENCIA)

            ' Precedence for the concept-30 piece: a captured 51B uses its Cap1. Otherwise a
            ' captured 51D with Cap3 = 1 supplies its Cap1. A captured 51D with any other Cap3
            ' leaves the piece at 0. The tax calculation runs only when neither 51B nor 51D is
            ' captured.
            If pConceptos.Item("30").Reglamento = 86 Then

                If pConceptos.Item("51B").Capturado Then

                    mImporte51xx = pConceptos.Item("51B").Cap1

                Else
                    If pConceptos.Item("51D").Capturado Then
                        If pConceptos.Item("51D").Cap3 = 1 Then
                            mImporte51xx = pConceptos.Item("51D").Cap1
                        End If
                    Else
                        ' Example: SueldoDiario 100 gives a base of 3000. A concept-30 Total of
                        ' 7300 with EX30 0 gives a slice of 7300 / 365 * 30 = 600, so tax is
                        ' computed on 3600. If tax(3600) - tax(3000) = 60, the factor is 0.1 and
                        ' the piece is 7300 * 0.1 = 730.
                        mOrdinariasSinExento = pConceptos("30").Total - pConceptos("EX30").Total

                        mExentoSinVR = mOrdinariasSinExento / 365 * mINT2

                        mTotal_ISPT = mDIFERENCIA + mExentoSinVR

                        mImpuestoSinEXENTO.CalculoReglamento113SinSubsEmp_(mTotal_ISPT)

                        mDiferencia_ISPT = mImpuestoSinEXENTO.ISPT - mImpuestoTOTAL.ISPT

                        ' A zero slice (everything exempt) has no rate to derive, so the piece is
                        ' set to 0 instead of dividing.
                        If mExentoSinVR <> 0 Then

                            mFactorTotal = mDiferencia_ISPT / mExentoSinVR
                            mImporte51xx = mOrdinariasSinExento * mFactorTotal

                        Else
                            mImporte51xx = 0
                        End If
                    End If

                End If
            Else
                mImporte51xx = 0
            End If

            ' This piece does not look at the 51B or 51D captures, so a captured 51B still has the
            ' concept-21 piece added on top at the final sum.
            If pConceptos.Item("21").Reglamento = 86 Then
                ' -----------------------------------------------------------------------------------------------VR
                mOrdinariasSinEXVR = pConceptos("21").Total - pConceptos("EX21").Total

                mVrSinExento = mOrdinariasSinEXVR / 365 * mINT2

                mTotal_ISPT = mDIFERENCIA + mVrSinExento

                mImpuesto51D.CalculoReglamento113SinSubsEmp_(mTotal_ISPT)

                mDiferencia_ISPT = mImpuesto51D.ISPT - mImpuestoTOTAL.ISPT

                If mVrSinExento <> 0 Then

                    mFactorTotal = mDiferencia_ISPT / mVrSinExento
                    mImporte51D = mOrdinariasSinEXVR * mFactorTotal

                Else
                    mImporte51D = 0
                End If
            Else
                mImporte51D = 0
            End If

            ' The two pieces are summed here, so whichever branch produced 0 simply contributes
            ' nothing.
            pConceptos.Item("51B").Total = mImporte51xx + mImporte51D

            '     27/08/2023
            ' Si Es Mes de Aguinaldo solo pagará este concepto No el 51 ni el 51A
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' These four totals are overwritten with 0 after the other routines may have set
                ' them. The zeroing holds only if those routines do not run again after this one
                ' in the same period.
                pConceptos.Item("51A").Total = 0
                pConceptos.Item("51").Total = 0
                pConceptos.Item("IMP1").Total = 0
                pConceptos.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C. A capture takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
    ''' Otherwise it takes the ratio of tax to a month's salary and applies it to the PGR3 total.
    ''' Example: SueldoDiario 200 in a 30-day month gives 6000; if ISPT is 600 the factor is 0.1,
    ''' and PGR3 2500 yields 250.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim pDIAS As Integer
        Dim pSUELDO As Double
        Dim mFactorTotal As Double = 0, mImporte51 As Double
        Dim mImpuesto51 As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("51C")
            If (mCONCEPTO.Capturado) Then
                If (mCONCEPTO.Cap1 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' Uses the real length of the month containing the period start, so February gives
                ' 28 or 29 days and a 31-day month gives 31.
                pDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                pSUELDO = mTRABAJADOR.SueldoDiario * pDIAS

                mImpuesto51.CalculoReglamento113_(pSUELDO)
                mFactorTotal = mImpuesto51.ISPT / pSUELDO

                mImporte51 = mCONCEPTOS.Item("PGR3").Total * mFactorTotal

                mCONCEPTO.Total = mImporte51
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Touches 51D only when it is captured; otherwise its Total is left as is. Cap3 = 0 charges
    ''' Cap1. Any other Cap3 leaves only the 0.01 marker. With Cap3 = 1, d_51x_REGLAMENTO_86_ moves
    ''' 51D's Cap1 into 51B instead.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If (mCONCEPTO.Capturado) Then
                If mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Replaces the 51B total with the first nonzero of Cap1, Cap2 and Cap3 whether or not
    ''' Capturado is set. If all three are zero, the total computed by d_51x_REGLAMENTO_86_
    ''' survives. When it runs after that routine, a capture therefore overrides the computed value.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("51B").Cap1 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf (.Item("51B").Cap2 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf (.Item("51B").Cap3 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1 or 0, and Cap2 and Cap3 are ignored here. Otherwise every 51C
    ''' balance record charges the smaller of its balance and its scheduled discount and stores what
    ''' remains. With no balance collection the total is left untouched.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each pSALDO As CLS_SALDOS In mSALDOS
                        If pSALDO.ClaveConcepto = "51C" Then

                            Dim pSALDO_DIFERENCIA As Double = pSALDO.Saldo - pSALDO.Descuento
                            ' Example: Saldo 500 with Descuento 200 adds 200 and leaves a
                            ' remainder of 300. Saldo 150 with Descuento 200 adds 150 and leaves
                            ' 0. Equal values add the balance and leave 0. Total accumulates
                            ' across records and adds to any prior Total, but Saldo keeps only the
                            ' last matching record's remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(pSALDO_DIFERENCIA > 0, pSALDO.Descuento, pSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(pSALDO_DIFERENCIA > 0, pSALDO_DIFERENCIA, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override pattern as 51B: the first nonzero of Cap1, Cap2 and Cap3 replaces the 51E
    ''' total, and all zeros leave it unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If (.Item("51E").Cap1 <> 0) Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf (.Item("51E").Cap2 <> 0) Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf (.Item("51E").Cap3 <> 0) Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52 from the worker's integrated daily salary and the latest dated rate row,
    ''' as the sum of five parts. These are: an excess part over three minimum salaries, two
    ''' proportional parts, and two parts capped at a multiple of the minimum salary. Each part is
    ''' multiplied by a day count. A capture, or an integrated salary under the configured minimum
    ''' times 1.0452, bypasses the calculation.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTO As CLS_CONCEPTO, pTRABAJADOR As CLS_TRABAJADORc
        Dim mPERIODOS As CLS_PERIODO
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS, mANUAL As CLS_COLLECTION_CONCEPTOS
        Dim mDOUBLE1 As Double, mDOUBLE2 As Double, mDOUBLE3 As Double, mDOUBLE4 As Double, pSALARIO_MINIMO_PATRONAL As Double
        Dim mRows() As DataRow, mRow As DataRow
        Dim mPorcePad As Double, mPorceGasMed As Double, mPorceInvVid As Double, mUMA3 As Integer, mIVST3 As Integer
        Dim mSalario As Double, mG1 As Double, mG2 As Double, mG3 As Integer, mVecesIVST As Integer
        Dim pDIAS1 As Integer, pDIAS2 As Integer, pDIAS As Integer
        Dim mEventualidadDescontada As Integer
        Dim mExcedente_Sin_Faltas As Integer, mVarios_Sin_Faltas As Integer, mExtras_Sin_Faltas As Integer
        Dim mInvalidez_Sin_Ausencias As Integer, mCesantia_Sin_Ausencias As Integer

        Try

            pConceptos = mCONCEPTOS
            mPERIODOS = mPERIODO
            pTRABAJADOR = mTRABAJADOR
            mANUAL = mANUALES

            Dim pDIASMES As Integer

            ' This variable is the minimum salary only until the fifth component overwrites it, so
            ' later reads in the computed branch get that component and not the minimum.
            pSALARIO_MINIMO_PATRONAL = gPARAMS02.SalarioMinimoDf
            mDOUBLE1 = GetSalarioMinimo_(pTRABAJADOR, mPERIODOS)

            pDIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            pDIAS1 = mANUALES("DAUS").AcumuladoMensual
            pDIAS1 = pDIAS1 - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            If mEventualidadDescontada >= 7 Then
                pDIAS1 -= 7
            Else
                pDIAS1 = 0
            End If

            ' DAUS total less DINCAP, DIASM and DIAST. It is subtracted again only from the two
            ' capped components' day counts.
            pDIAS2 = mCONCEPTOS("DAUS").Total
            pDIAS2 = pDIAS2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            pDIAS = pDIAS1 + pDIAS2
            pDIAS = IIf(pDIAS < 0, 0, pDIAS)
            ' mUMA3 is an Integer, so the summed day totals are rounded to a whole number on
            ' assignment.
            mUMA3 = CDbl(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPXP").Total)
            mIVST3 = 0
            ' The single extra day is granted only when all five conditions hold together.
            If pDIASMES = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mIVST3 = 1
            End If
            mCONCEPTO = mCONCEPTOS.Item("52")

            ' The first three day counts are identical. The last two also subtract pDIAS2, so
            ' these two parts drop by one day per counted DAUS day. Example: mUMA3 15, DAUS 1 and
            ' zero DINCAP, DIASM and DIAST give 15, 15, 15, 14 and 14.
            mExcedente_Sin_Faltas = mUMA3 - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            mVarios_Sin_Faltas = mUMA3 - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            mExtras_Sin_Faltas = mUMA3 - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            mInvalidez_Sin_Ausencias = mUMA3 - pDIAS2 - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            mCesantia_Sin_Ausencias = mUMA3 - pDIAS2 - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)

            ' Capture precedence is Cap1, Cap2, Cap3. Only a Cap1 capture is also added to DNOM,
            ' so DNOM sums across calls only the workers captured through Cap1.
            If mCONCEPTO.Capturado Then

                If (mCONCEPTO.Cap1 <> 0) Then

                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    '                                     Variable acumulativa de Importe de Nomina de Los Empleados
                    '                                     Muestra la sumas de los importes de los trabajadores con 
                    '                                     un concepto capturado y sumado a la variable acumulativa
                    mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1

                ElseIf (mCONCEPTO.Cap2 <> 0) Then

                    mCONCEPTO.Total = mCONCEPTO.Cap2

                ElseIf (mCONCEPTO.Cap3 <> 0) Then

                    mCONCEPTO.Total = mCONCEPTO.Cap3

                Else

                    mCONCEPTO.Total = 0

                End If

            ElseIf pTRABAJADOR.SueldoIntegrado < pSALARIO_MINIMO_PATRONAL * 1.0452 Then
                '         El Sueldo diario integrado no puede ser menor al Salario MIinimo de 92
                pConceptos("52").Total = 0
            Else

                mDOUBLE4 = (pConceptos("DVAC").Total * pConceptos("21").Total + pConceptos("30").Total) /
                    365

                mDOUBLE2 = (CDbl(pConceptos("10").Total) + pConceptos("19").Total + pConceptos("18").Total + pConceptos("17").Total + pConceptos("45").Total) / mUMA3

                ' From here on, every component uses the integrated daily salary, not the plain
                ' daily salary.
                mSalario = pTRABAJADOR.SueldoIntegrado

                ' Takes the latest rate row dated on or before the period's end. With no row, every rate and
                ' cap stays 0 and 52 comes out as 0.
                mRows = dbPORCIMSS.Select("FECHA<='" & mPERIODOS.FechaFinal & "'", "FECHA DESC")

                ' Null rate columns become 0, which zeroes that component. mG3 and mVecesIVST are
                ' Integers, so their values are rounded when read.
                If mRows.Length > 0 Then
                    mRow = mRows(0)
                    mPorcePad = IIf(Not IsDBNull(mRow("cpt")), mRow("cpt"), 0)
                    mPorceGasMed = IIf(Not IsDBNull(mRow("pdt")), mRow("pdt"), 0)
                    mPorceInvVid = IIf(Not IsDBNull(mRow("crpt")), mRow("crpt"), 0)
                    mG1 = IIf(Not IsDBNull(mRow("ivt")), mRow("ivt"), 0)
                    mG2 = IIf(Not IsDBNull(mRow("cvt")), mRow("cvt"), 0)
                    mG3 = IIf(Not IsDBNull(mRow("cvst")), mRow("cvst"), 0)
                    mVecesIVST = IIf(Not IsDBNull(mRow("ivst")), mRow("ivst"), 0)
                End If
                pDIAS = pConceptos("DVIG").Total + pConceptos("DVAC").Total + pConceptos("DPEND").Total +
                    pConceptos("DIASC").Total + pConceptos("SEPD").Total + mIVST3 + pConceptos("DPXP").Total

                Dim pFALTAS As Integer
                pFALTAS = (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
                If mPERIODOS.Categoria = "QUINCENAL" And pFALTAS >= 15 Then pDIAS -= mIVST3

                Dim pIntegrados As Integer = pConceptos("DAUS").Total - pFALTAS

                pDIAS = IIf(pDIAS <= 0, 0, pDIAS)
                pFALTAS = IIf(pFALTAS <= 0, 0, pFALTAS)
                pIntegrados = IIf(pIntegrados <= 0, 0, pIntegrados)

                If pDIAS < pFALTAS + pIntegrados Then pFALTAS = 0

                ' Example: minimum 100, integrated salary 500, rate 1.1 and 15 days give (500 -
                ' 300) * 0.011 * 15 = 33. A salary under three minimums would give a negative
                ' value, so it is clamped to 0.
                mDOUBLE1 = (mSalario - pSALARIO_MINIMO_PATRONAL * 3) * (mPorcePad / 100) * mExcedente_Sin_Faltas
                If mDOUBLE1 < 0 Then mDOUBLE1 = 0
                ' These two parts apply their percentage to the full integrated salary with no
                ' threshold or cap.
                mDOUBLE2 = (mSalario * (mPorceGasMed / 100) * mVarios_Sin_Faltas)
                mDOUBLE3 = (mSalario * (mPorceInvVid / 100) * mExtras_Sin_Faltas)

                ' The salary base is capped at mVecesIVST minimum salaries. Example: minimum 100
                ' and a multiple of 25 cap the base at 2500, so a salary of 500 is used as is, and
                ' a salary of 3000 is replaced by 2500.
                If pTRABAJADOR.SueldoIntegrado >= mVecesIVST * pSALARIO_MINIMO_PATRONAL Then
                    mDOUBLE4 = pSALARIO_MINIMO_PATRONAL * mVecesIVST * (mG1 / 100) * mInvalidez_Sin_Ausencias
                Else
                    mDOUBLE4 = pTRABAJADOR.SueldoIntegrado * (mG1 / 100) * mInvalidez_Sin_Ausencias
                End If

                ' Same cap rule with mG3 as the multiple and mG2 as the rate. The result goes into
                ' the minimum-salary variable because no other variable holds it.
                If pTRABAJADOR.SueldoIntegrado >= mG3 * pSALARIO_MINIMO_PATRONAL Then
                    pSALARIO_MINIMO_PATRONAL = pSALARIO_MINIMO_PATRONAL * mG3 * (mG2 / 100) * mCesantia_Sin_Ausencias
                Else
                    pSALARIO_MINIMO_PATRONAL = pTRABAJADOR.SueldoIntegrado * (mG2 / 100) * mCesantia_Sin_Ausencias
                End If

                If mDOUBLE1 < 0 Then mDOUBLE1 = 0

                ' 52A is zeroed only in this computed branch. A captured 52 or the low-salary
                ' branch leaves 52A as it was.
                pConceptos("52").Total = mDOUBLE1 + mDOUBLE2 + mDOUBLE3 + mDOUBLE4 + pSALARIO_MINIMO_PATRONAL

                pConceptos("52A").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 charges Cap1 and also overwrites concept 45 with it, so anything reading 45
    ''' afterwards sees the captured amount. Without a capture, 53 simply mirrors the current 45
    ''' total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' 54 and 54A always receive the same value. A capture with Cap1 nonzero sets both to Cap1. A
    ''' capture with Cap1 zero leaves both untouched. Without a capture, both copy concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then

                    If (.Item("54").Cap1 <> 0) Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the pension applies once its start date is on or before
    ''' the period end. TipoPension 1 takes a percentage of PERC, with 51 and 52 first subtracted
    ''' when TratamientoPension is not 0. TipoPension 2 is the fixed ValorPension. Any other case
    ''' writes 0. Example: PERC 10000, 51 1200, 52 300 and value 20 give 2000 with treatment 0 and
    ''' 1700 otherwise. The routine relies on 51 and 52 being current.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO

        Dim mImporte As Double
        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS_ = mCONCEPTOS
            pPERIODO = mPERIODO
            ' Verifica si el concepto fue capturado Maual Calculo
            If pCONCEPTOS_("55").Capturado Then
                pCONCEPTOS_("55").Total = pCONCEPTOS_("55").Cap1
            Else

                If pTRABAJADOR.FechaInicioPension <= pPERIODO.FechaFinal Then
                    If pTRABAJADOR.TipoPension = 1 Then '           Percepction - Deducciones
                        If pTRABAJADOR.TratamientoPension = 0 Then
                            mImporte = pCONCEPTOS_("PERC").Total * pTRABAJADOR.ValorPension / 100
                        Else
                            mImporte = (pCONCEPTOS_("PERC").Total - (pCONCEPTOS_("51").Total + pCONCEPTOS_("52").Total)) * pTRABAJADOR.ValorPension / 100
                        End If

                    ElseIf pTRABAJADOR.TipoPension = 2 Then
                        mImporte = pTRABAJADOR.ValorPension
                    End If
                End If
                pCONCEPTOS_("55").Total = mImporte
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 56. A capture takes the first nonzero of Cap1, Cap2 and Cap3, or 0. Tipo_mov_infonavit
    ''' = 1 forces 0. Credit types 1 to 4 derive a day count and then an amount per type. Any other
    ''' credit type leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim pPERIODO As CLS_PERIODO
        Dim pANUALES As CLS_COLLECTION_CONCEPTOS, pTRABAJADOR As CLS_TRABAJADORc
        Dim mImporteSinCreditoA As Double
        Dim mImporteConCreditoB As Double
        Dim mDiasDescontadosInfonavit As Double, mDiasTopeQuincena As Double
        Dim mSalarioMinimo As Double
        Dim mLINEAS_110_79_ As DataRow()
        Dim vPorcentaje As Double = 0.0
        Dim mINCAPACIDADES As String
        Dim mINCAPACIDADES_ROWS() As DataRow
        Dim mINCAPACIDADES_COUNT As Integer


        Try
            Dim pDiasMes As Integer

            pPERIODO = mPERIODO
            pANUALES = mANUALES
            pTRABAJADOR = mTRABAJADOR
            pDiasMes = Date.DaysInMonth(pPERIODO.FechaInicial.Year, pPERIODO.FechaInicial.Month)
            mCONCEPTO = mCONCEPTOS.Item("56")

            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, each matching absence row and each matching
                            ' incapacity row between the credit start and the period end removes
                            ' one day, and the result is floored at 0.
                            mDiasDescontadosInfonavit = mTRABAJADOR.DiasCalculoInfonavit

                            ' Both filters match the worker by the trimmed key and format both
                            ' dates as day/month/year strings.
                            mINCAPACIDADES = "(cve146='" & pTRABAJADOR.Clave.Trim & "') " &
                                "and (fha194>='" & Format(pTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(pPERIODO.FechaFinal, "dd/MM/yyyy") & "') " &
                                    "and (tipo IN ('F','O','P','R','S'))"

                            mINCAPACIDADES_ROWS = gdtFALTAS.Select(mINCAPACIDADES)
                            mINCAPACIDADES_COUNT = mINCAPACIDADES_ROWS.Length

                            mINCAPACIDADES = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim & "') " &
                                "and (FECHA>='" & Format(pTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(pPERIODO.FechaFinal, "dd/MM/yyyy") & "') " &
                                "and (tipo in ('I','M','T'))"
                            mINCAPACIDADES_ROWS = gdtINCAPACIDADES.Select(mINCAPACIDADES)
                            mINCAPACIDADES_COUNT += mINCAPACIDADES_ROWS.Length

                            mDiasDescontadosInfonavit -= mINCAPACIDADES_COUNT
                            If mDiasDescontadosInfonavit <= 0 Then mDiasDescontadosInfonavit = 0
                        Else
                            ' In non-proportional mode, the days are the sum of DVIG, DVAC, DIASC,
                            ' DPEND and SEPD less DAUS, with no floor applied.
                            mDiasDescontadosInfonavit = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            mDiasDescontadosInfonavit -= mCONCEPTOS("DAUS").Total
                        End If
                        mDiasTopeQuincena = mTRABAJADOR.DiasTopeInfonavit


                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For a grant on or before the fixed cutoff, the percentage comes from
                            ' the table row whose range contains the salary multiple (lower bound
                            ' exclusive, upper inclusive). ValorCredito 20, 25 or 30 selects that
                            ' column, and any other value is used directly. With no matching row
                            ' the percentage stays 0, so 56 comes out as 0.
                            If (pTRABAJADOR.FechaOtorgamiento <= "30/1/1998") Then

                                mSalarioMinimo = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)
                                Dim VECES_SALARIO As Double = pTRABAJADOR.SueldoIntegrado / mSalarioMinimo


                                mLINEAS_110_79_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VECES_SALARIO & " AND Rango_superior >= " & VECES_SALARIO)
                                If mLINEAS_110_79_.Length > 0 Then
                                    If pTRABAJADOR.ValorCredito = 20 Then
                                        vPorcentaje = mLINEAS_110_79_(0)("20%")
                                    ElseIf pTRABAJADOR.ValorCredito = 25 Then
                                        vPorcentaje = mLINEAS_110_79_(0)("25%")
                                    ElseIf pTRABAJADOR.ValorCredito = 30 Then
                                        vPorcentaje = mLINEAS_110_79_(0)("30%")
                                    Else
                                        vPorcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                vPorcentaje = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: percentage 20, integrated salary 400 and 15 days give 20 *
                            ' 400 * 15 / 100 = 1200.
                            mCONCEPTO.Total = vPorcentaje * (mTRABAJADOR.SueldoIntegrado * mDiasDescontadosInfonavit) / 100
                            mImporteConCreditoB = mTRABAJADOR.SueldoIntegrado * mDiasTopeQuincena * (vPorcentaje / 100)


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' Type 2 charges half of a 30-day amount regardless of the day count.
                            ' Example: ValorCredito 900 gives 450.
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * 15
                            mImporteConCreditoB = mTRABAJADOR.ValorCredito
                            mImporteConCreditoB = (mImporteConCreditoB / 30) * mDiasTopeQuincena

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            mSalarioMinimo = gPARAMS02.SalarioMinimoDf

                            ' Example: minimum 200, ValorCredito 3 and 15 days give 200 * 3 / 30 *
                            ' 15 = 300.
                            mCONCEPTO.Total = mSalarioMinimo * mTRABAJADOR.ValorCredito / 30 * mDiasDescontadosInfonavit

                            mImporteSinCreditoA = mSalarioMinimo * mTRABAJADOR.ValorCredito
                            mImporteConCreditoB = mImporteSinCreditoA / 30 * mDiasTopeQuincena
                            ' At month end, if at least 30 DVIG plus SEPD days are counted for the
                            ' month and a charge exists, the shortfall against the capped monthly
                            ' amount is added. The shortfall is also recorded in Cap3. Example: a
                            ' monthly 600 at tope 30 days, 280 already accumulated and 300 now
                            ' adds 20.
                            If pPERIODO.IsMesFin Then
                                Dim pDIFERENCIA As Double = pANUALES("DVIG").AcumuladoMensual + pANUALES("SEPD").AcumuladoMensual +
                                    mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total

                                If pDIFERENCIA >= 30 AndAlso mCONCEPTO.Total > 0 Then
                                    Dim pImporte As Double
                                    pImporte = mImporteConCreditoB - (pANUALES("56").AcumuladoMensual + mCONCEPTO.Total)
                                    If pImporte > 0 Then
                                        mCONCEPTO.Cap3 = pImporte
                                        mCONCEPTO.Total += pImporte
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override pattern as 51B and 51E: the first nonzero of Cap1, Cap2 and Cap3 replaces the
    ''' 56A total, and all zeros keep the existing value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
