' Computes a worker's payroll day counts (vacation, paid, effective, seventh-day, absence,
' special-leave, rest and disability days), a capped welfare amount, and employer provisions for
' social security, housing fund and year-end bonus. Each method takes the worker, the period and
' the concept collection, reads totals already stored under other concept keys, and writes its
' result into the Total (and sometimes Cap1) of one or more keys, returning nothing. Results
' therefore depend on which methods have already run: the seventh day reads DVIG and DVAC, paid
' days read SEPD and the absence keys, and the welfare and provision methods read DNOM, SEPD,
' DPEND, DAUS and DINCAP. A concept marked Capturado generally keeps its captured Cap1 instead of
' a computed value. Any exception is shown in a message box and swallowed, so keys written before
' the failure keep their new values.
Imports LORVAVEX.ESPIRIT.PERSISTENCIA
Imports LORVAVEX.ESPIRIT.BaseDeDatos
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULAR
Imports LORVAVEX.ESPIRIT.CALCULO.UTILS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.PERSISTENCIA.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TORLERA
#Region " Formula_Code"


#Region " DIAS DE TRABAJADOR"

    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPer As CLS_PERIODO = mPERIODO
                    Dim mDia As Integer = 0
                    ' Captured vacation days win outright, and Exit Function inside the Try skips
                    ' the row count below.
                    If .Item("DVAC").Capturado Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                        Exit Function
                    End If

                    Dim mFiltro As String = ""
                    Dim d1 As Date
                    Dim d2 As Date

                    ' Cutoff type "A" counts vacations between the period's cutoff dates. Any
                    ' other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        d1 = mPer.FechaCorteInicial
                        d2 = mPer.FechaCorteFinal
                    Else
                        d1 = mPer.FechaInicial
                        d2 = mPer.FechaFinal

                    End If
                    'In Mexico, Vacation days must be charged BASED ON START PAY.
                    If mTRABAJADOR.FechaUltimoMov >= d1 And mTRABAJADOR.FechaUltimoMov <= d2 Then d1 = mTRABAJADOR.FechaUltimoMov

                    ' The filter matches the worker key, the date range and absence code V, with
                    ' the dates written as dd/MM/yyyy text. Each matching row of gdtVACACIONES
                    ' counts as one day, so two rows for the same date count twice.
                    mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(d1, "dd/MM/yyyy") & "' and FECHA<='" & Format(d2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                    mDia = gdtVACACIONES.Select(mFiltro).Length
                    .Item("DVAC").Total = mDia
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim mDiasVac As Double = 0
        Dim mDiasSep As Double = 0
        Dim mDiasAus As Double = 0
        Dim mTotalDias As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPer = mPERIODO
            mCON = mCONCEPTOS

            ' Precedence: a captured DNOM sets both DNOM and DVIG. Otherwise a captured DVIG's
            ' Total is copied, which holds the captured value only after c_DVIG_DiasTrabajados has
            ' set it from Cap1. Otherwise the vigencia-pay rule or the standard count applies.
            If mCON.Item("DNOM").Capturado Then
                mCON.Item("DNOM").Total = mCON.Item("DNOM").Cap1
                mCON.Item("DVIG").Total = mCON.Item("DNOM").Cap1
            ElseIf mCON.Item("DVIG").Capturado Then
                mCON("DNOM").Total = mCON("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' With PagoVigencia "SI" both accumulators are still zero, so the result is worked
                ' days minus vacation days plus the seventh day. For example, 15 worked, 2
                ' vacation and SEPD 2.5 give 15.5, with no absences subtracted.
                mCON("DNOM").Total = mTRAB.DiasTrabajados - mCON.Item("DVAC").Total
                mTotalDias = mCON("DNOM").Total
                mCON("DNOM").Total = mTotalDias - (mDiasVac + mDiasAus) + mCON("SEPD").Total
            Else
                ' Standard count: worked days plus the seventh day, minus DVAC and DIASC. For
                ' example, 7 worked plus SEPD 1 minus 0 gives 8.
                mTotalDias = mTRAB.DiasTrabajados + mCON.Item("SEPD").Total
                mDiasVac = mCON("DVAC").Total + mCON.Item("DIASC").Total
                mDiasAus = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total

                mCON("DNOM").Total = mTotalDias - mDiasVac

                ' Weekly categories (first letter S) are capped at 6 before absences come off, so
                ' the 8 above becomes 6, and 1 absence day then leaves 5.
                If Mid(mPer.Categoria, 1, 1) = "S" And mCON("DNOM").Total > 6 Then mCON("DNOM").Total = 6



                ' This floor runs before absences are subtracted. The floor after the If block
                ' catches a negative produced by the subtraction.
                If (mCON("DNOM").Total < 0) Then mCON("DNOM").Total = 0

                ' Copies each absence Total into its Cap1. c_DAUS_DiasAusentismos and
                ' c_DINCAP_DiasIncapacidad take Cap1 whenever it is nonzero, so a later call to
                ' either keeps these values instead of re-reading the worker.
                mCON.Item("DIASF").Cap1 = mCON.Item("DIASF").Total
                mCON.Item("DINCAP").Cap1 = mCON.Item("DINCAP").Total
                mCON.Item("DIASM").Cap1 = mCON.Item("DIASM").Total
                mCON.Item("DIAST").Cap1 = mCON.Item("DIAST").Total
                mCON.Item("DIASO").Cap1 = mCON.Item("DIASO").Total
                mCON.Item("DIASP").Cap1 = mCON.Item("DIASP").Total
                mCON.Item("DIASR").Cap1 = mCON.Item("DIASR").Total
                mCON.Item("DIASS").Cap1 = mCON.Item("DIASS").Total

                ' DAUS receives the sum of the eight absence keys in both Cap1 and Total. DIASC
                ' and DIASX are not part of it.
                mCON.Item("DAUS").Cap1 = mCON.Item("DINCAP").Cap1 + mCON.Item("DIASM").Cap1 + mCON.Item("DIAST").Cap1 + mCON.Item("DIASF").Cap1 + mCON.Item("DIASO").Cap1 + mCON.Item("DIASP").Cap1 + mCON.Item("DIASR").Cap1 + mCON.Item("DIASS").Cap1
                mCON.Item("DAUS").Total = mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASF").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
                mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total


                ' Continuing the example, 6 after the cap minus DAUS 1 leaves 5 paid days.
                mCON("DNOM").Total = mCON("DNOM").Total - mCON.Item("DAUS").Total
            End If

            ' Applies to every branch, so even a captured negative DNOM ends at zero, while the
            ' DVIG set in the first branch keeps the captured value.
            If (mCON("DNOM").Total < 0) Then mCON("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mDias As Integer
            Dim mImporte As Double

            mCON = mCONCEPTOS

            ' Assigning to an Integer rounds the sum of DNOM and DPEND, half to even, so 10.5 days
            ' becomes 10.
            mDias = mCON("DNOM").Total + mCON("DPEND").Total
            ' The cap base is the UMA or the minimum wage, depending on concept 49's AplicaUma,
            ' times the days, truncated by Fix. For example, 100.45 × 15 = 1506.75 gives 1506.
            mImporte = Fix(CDec(CDbl(IIf((mCON("49").AplicaUma = "SI"), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDias))

            Dim mClaves As String
            Dim mConc As CLS_CONCEPTO
            ' Adds every perception whose key appears as a whole comma-separated entry in
            ' ConceptosPrevisionSocial. The last key in that list also needs a trailing comma. The
            ' sum adds to the existing 49 Total, so it is not reset first.
            For Each mConc In mCONCEPTOS
                ' Appending a comma to the key and prefixing the list with one makes key 4 search
                ' for ",4,". It therefore does not match inside entries such as 14 or 49.
                mClaves = mConc.Clave.Trim & ","
                ' InStr yields the match position, or 0 when the key is absent. Combined with the
                ' perception-type test, the condition is nonzero only when both hold.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mClaves)) And (mConc.TipoConcepto.Trim = "P") Then

                    mCON("49").Total += mConc.Total
                End If
            Next
            ' The welfare amount is copied into EX49, capped at the daily base times the days.
            mCON("EX49").Total = IIf(mCON("49").Total > mImporte, mImporte, mCON("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDiasTrabajador As Integer

            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured DVAC whose Cap1 is 0 leaves the existing Total untouched rather
                    ' than zeroing it. Likewise, a non-captured worker with no vacation days keeps
                    ' whatever DVAC Total already holds, such as the count from
                    ' c_DVAC_DiasDeVacaciones.
                    If (.Item("DVAC").Capturado) Then
                        If (.Item("DVAC").Cap1 <> 0) Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else

                        mDiasTrabajador = mTRABAJADOR.DiasVacaciones
                        If (mDiasTrabajador > 0) Then
                            .Item("DVAC").Total = mDiasTrabajador
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim mDiasAus As Double = 0
        Dim mDiasVac As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPer = mPERIODO
            mCON = mCONCEPTOS

            ' A captured DVIG keeps Cap1 and skips the weekly cap, the fortnight rule and the
            ' floor below.
            If mCON.Item("DVIG").Capturado Then
                mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1
                Exit Function
            Else

                ' mDiasVac collects the days removed from worked days. mDiasAus is not subtracted
                ' here; it only drives the fortnight rule below.
                mDiasVac = mCON("DVAC").Total + mCON.Item("DIASC").Total + mCON.Item("DPXP").Total + mCON.Item("DMAT").Total + mCON.Item("DDEF").Total
                mDiasAus = mCON.Item("DIASF").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total

                ' For example, 15 worked days minus 3 vacation days gives 12.
                mCON("DVIG").Total = mTRAB.DiasTrabajados - mDiasVac

                ' Weekly categories are capped at 6. The fortnight rule that follows then sets
                ' DVIG to exactly 15, whatever the subtraction gave, when PagoVigencia is "NO",
                ' the category starts with Q and the five absence keys total 15 or more.
                If Mid(mPer.Categoria, 1, 1) = "S" And mCON("DVIG").Total > 6 Then mCON("DVIG").Total = 6
                ' Para afectar adecuadamente el pago de vacaciones y aguinaldo en quincena, hasta no cubrir 15 dias de 'Pago de Vigencia' no se puede realizar abono por pago de septimo
                If gPARAMS02.PagoVigencia = "NO" And Mid(mPer.Categoria, 1, 1) = "Q" And mDiasAus >= 15 Then mCON("DVIG").Total = 15
                ' The floor runs last, so a vacation count larger than worked days yields 0.
                If (mCON("DVIG").Total < 0) Then mCON("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc

        Dim X As Object
        Try

            mTRAB = mTRABAJADOR
            With mCONCEPTOS

                ' The seventh day is one sixth of DVIG plus DPXP, DMAT, DDEF and DVAC, read from
                ' totals already stored. For example, 12 + 0 + 0 + 0 + 3 = 15 gives 2.5, written
                ' to both Cap1 and Total.
                X = (.Item("DVIG").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total + .Item("DVAC").Total) / 6

                .Item("SEPD").Cap1 = X
                .Item("SEPD").Total = X

                ' With PagoVigencia "NO", six absence keys are scaled in place by the worker's
                ' FACTOR_SD, and values under 1 become 0. For example, DIASF 2 with FACTOR_SD 1.5
                ' becomes 3, while DIASF 0.5 becomes 0. Each call rescales the current totals
                ' again.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * mTRAB.FACTOR_SD, 0)
                    .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * mTRAB.FACTOR_SD, 0)
                    .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * mTRAB.FACTOR_SD, 0)
                    .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * mTRAB.FACTOR_SD, 0)
                    .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * mTRAB.FACTOR_SD, 0)
                    .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * mTRAB.FACTOR_SD, 0)
                    ' DAUS is rebuilt from the scaled keys plus the unscaled DINCAP, DIASM, DIAST
                    ' and DIASO. DIASC and DIASX are scaled but not summed.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A nonzero Cap1 wins even when the concept is not marked captured, which is
                    ' how the Cap1 values written by c_DNOM_DiasDeNomina carry through. A captured
                    ' zero gives 0.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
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

#End Region


#Region " Permiso Especial y Dias de Descanso"

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim bdtAUSENTISMOS As DataTable
                Dim mCONC As CLS_COLLECTION_CONCEPTOS
                Dim mPer As CLS_PERIODO
                Dim filtro As String
                Dim mContador As Integer

                mCONC = mCONCEPTOS
                mPer = mPERIODO

                ' If GetAusentismos returns Nothing, mContador stays at its default of 0 and DPE
                ' is set to 0.
                bdtAUSENTISMOS = .GetAusentismos
                If Not (bdtAUSENTISMOS Is Nothing) Then
                    ' DataTable.Select parses #-delimited literals as dates, so they are written
                    ' month first. The range is inclusive, only type PE counts, and each row
                    ' counts as one day.
                    filtro = "(fecha_ausentismo>=#" & Format(mPer.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPer.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    mContador = bdtAUSENTISMOS.Select(filtro).Length
                End If

                mCONC.Item("DPE").Total = mContador
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same rule as for DAUS: a nonzero or captured Cap1 wins over the worker's own
                ' disability days.
                If (.Item("DINCAP").Cap1 <> 0) Or (.Item("DINCAP").Capturado) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Provisiones "

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPer As CLS_PERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim mSMO As Double
            Dim mTope25 As Double, mTope3 As Double
            Dim mPorcCF As Double, mPorcCP As Double, mPorcPD As Double, mPorcCRP As Double, mPorcIV As Double, mPorcGuard As Double _
            , mPorcRetiro As Double, mPorcCV As Double, mPorcAPINF As Double
            Dim mFondo1 As Double, mFondo2 As Double, mFondo3 As Double, mFondo4 As Double, mFondo5 As Double _
            , mProv1 As Double, mProv2 As Double, mProv3 As Double
            Dim mFactor As Integer
            Dim mRiesgo As Double
            Dim mREgPat As DataRow
            Dim mPorcRows() As DataRow

            Dim mIvas As Double
            Dim mAPINF As Double

            mPer = mPERIODO
            mCONC = mCONCEPTOS
            ' The base is the UMA when PIMSP's AplicaUma is "SI", and the minimum wage otherwise.
            ' The two caps are 25 and 3 times the base, so a base of 100 gives 2500 and 300.
            mSMO = IIf(mCONC("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTope25 = mSMO * 25
            mTope3 = mSMO * 3

            Dim mDiasRiesgo As Integer
            Dim mDiasEnfermedad As Integer
            Dim mDiasMes As Integer
            ' Weekly categories add one day to every day count below.
            mFactor = IIf(Mid(mPer.Categoria, 1, 1) = "S", 1, 0)

            mDiasMes = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))


            mDiasMes = 0

            ' Rates come from the newest dbPORCIMSS row dated no later than now. With no such row
            ' every rate stays 0, so every provision is 0. Only retiro, cvp and APINF tolerate
            ' DBNull.
            mPorcRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If mPorcRows.Length > 0 Then
                With mPorcRows(0)
                    mPorcCF = .Item("cfp")
                    mPorcCP = .Item("cpp")
                    mPorcPD = .Item("pdp")
                    mPorcCRP = .Item("crpp")
                    mPorcIV = .Item("ivp")
                    mPorcGuard = .Item("guard")
                    mIvas = .Item("ivst")
                    mPorcRetiro = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    mPorcCV = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    mPorcAPINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If

            ' Sickness days are DAUS minus DINCAP, and risk days are DINCAP, both rounded to
            ' Integer. For example, DAUS 3 and DINCAP 1 give 2 and 1.
            mDiasEnfermedad = CInt(mCONC.Item("DAUS").Total - mCONC.Item("DINCAP").Total)
            mDiasRiesgo = CInt(mCONC.Item("DINCAP").Total)

            ' The work-risk rate comes from the worker's first employer-registration row, and is 0
            ' when there is none.
            mPorcRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If mPorcRows.Length > 0 Then
                mREgPat = mPorcRows(0)
                mRiesgo = mREgPat("RIESGO_TRABAJO")
            Else
                mRiesgo = 0
            End If

            ' Fondo1 to Fondo4 use period days plus mFactor plus mDiasMes minus risk days, while
            ' Fondo5 also subtracts sickness days. For a weekly period of 7 days with DINCAP 1 and
            ' DAUS 3, that gives 7 days for Fondo1 to Fondo4 and 5 days for Fondo5.
            mFondo1 = mSMO * (mPer.Dias + mFactor + mDiasMes - mDiasRiesgo) * (mPorcCF / 100) 'ENFERMEDAD Y MATERNIDAD CUOTA FIJA
            ' Only the part of the integrated salary above 3 times the base is charged. For
            ' example, a salary of 400 with a base of 100 gives 100 per day.
            If mTRABAJADOR.SueldoIntegrado > mTope3 Then 'ENFERMEDAD Y MATERNIDAD EXCEDENTE
                mFondo2 = (mTRABAJADOR.SueldoIntegrado - mTope3) * (mPer.Dias + mFactor + mDiasMes - mDiasRiesgo) * (mPorcCP / 100)
            Else
                mFondo2 = 0
            End If
            mFondo3 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - mDiasRiesgo) * (mPorcPD / 100)
            mFondo4 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - mDiasRiesgo) * (mPorcCRP / 100)
            mFondo5 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - (mDiasRiesgo + mDiasEnfermedad)) * (mRiesgo / 100)

            ' At or above 25 times the base, the daily amount becomes the base times the ivst
            ' value from the rate row instead of the integrated salary. This branch leaves
            ' mDiasMes out of the days.
            If mTRABAJADOR.SueldoIntegrado >= mTope25 Then 'Invalidez y vida
                mProv1 = mSMO * mIvas * (mPer.Dias + mFactor - (mDiasRiesgo + mDiasEnfermedad)) * (mPorcIV / 100)
            Else
                mProv1 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - (mDiasRiesgo + mDiasEnfermedad)) * (mPorcIV / 100)
            End If
            'Guarderias
            mProv2 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - (mDiasRiesgo + mDiasEnfermedad)) * (mPorcGuard / 100)

            'Cesantia y vejez
            If mTRABAJADOR.SueldoIntegrado >= mTope25 Then
                mProv3 = mSMO * mIvas * (mPer.Dias + mFactor + mDiasMes - (mDiasRiesgo + mDiasEnfermedad)) * (mPorcCV / 100)
                mAPINF = mSMO * mIvas * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total) * (mPorcAPINF / 100)
            Else
                mProv3 = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mFactor + mDiasMes - (mDiasRiesgo + mDiasEnfermedad)) * (mPorcCV / 100)
                mAPINF = mTRABAJADOR.SueldoIntegrado * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total) * (mPorcAPINF / 100)
            End If

            ' Invalidity (PROIV) and retirement (PROCV) amounts are also stored separately. PIMSP
            ' is the sum of the five funds and the three provisions.
            mCONC("PROIV").Total = mProv1
            mCONC("PROCV").Total = mProv3
            mCONC.Item("PIMSP").Total = mFondo1 + mFondo2 + mFondo3 + mFondo4 + mFondo5 + mProv1 + mProv2 + mProv3
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCONC As CLS_COLLECTION_CONCEPTOS
                Dim mPer As CLS_PERIODO
                Dim mFactorSD As Integer
                Dim mDiasDelMes As Integer
                Dim mDiasMes As Integer
                Dim mDiasAU As Integer

                mCONC = mCONCEPTOS
                mPer = mPERIODO
                ' Weekly categories add one day, as in the social security provision.
                mFactorSD = IIf(Mid(mPer.Categoria, 1, 1) = "S", 1, 0)

                mDiasDelMes = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                mDiasMes = 0
                ' The extra day applies only when all of these hold: a fortnight category, a
                ' 31-day month, IsMesFin, a worker type starting with C, and PagoConfianza
                ' enabled.
                If mDiasDelMes = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    mDiasMes = 1
                End If

                mDiasAU = mCONC("DAUS").Total
                ' The provision is a fixed 5% of integrated salary times days. For example, a
                ' salary of 400 with Dias 15, the extra day and DAUS 1 gives 400 × 15 × 0.05 =
                ' 300. DAUS passes through the Integer mDiasAU, so it is rounded.
                mCONC("PINFP").Total = (.SueldoIntegrado * (mPer.Dias + mFactorSD + mDiasMes - mDiasAU)) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " PROVISION AGUINALDO"
    'GAP00516-Y0M0-F5E3 Entorno Provisión Aguinaldo
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim X As Double

            mCONC = mCONCEPTOS

            Dim mAn As Integer
            Dim mDias() As DataRow
            ' DateDiff by year counts calendar-year boundaries crossed, not full years, and the +1
            ' makes the first calendar year look up 1. A December hire with a period ending the
            ' next January gives 1 + 1 = 2.
            mAn = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 '(es muy importante no quitar el +1)
            ' The lookup matches the worker type and the computed year as text, and only the first
            ' matching row is used.
            mDias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAn & "'")
            If mDias.Length > 0 Then
                ' The bonus is bonus days / 365 times (DNOM + DPEND) times the daily salary. For
                ' example, 15 / 365 × 10 × 200 ≈ 82.19. With no matching row the provision is 0.
                X = ((CInt(mDias(0)("dias_aguinaldo")) / 365) * (mCONC("DNOM").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            Else
                X = 0
            End If

            mCONC("PROAG").Total = X
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
