' Computes per-employee day counts and employer provisions for one payroll period. None of the
' methods returns a value; each writes its result into the totals of the concepts collection it is
' given. Most day methods first check whether a concept was captured and, if so, use its Cap1 as
' the total. Otherwise they derive it from the employee object, from shared absence and vacation
' tables, or from other concepts' totals. DNOM, DVIG and SEPD read DVAC, DIASC, the absence totals
' and each other, and the provision methods read DAUS, DINCAP, DNOM and DPEND, so the order in
' which the caller runs them decides which values each one sees. Settings come from the shared
' gPARAMS02. An exception is shown in a message box and swallowed, so the concept keeps whatever
' had been written before the failure.
Imports System.Windows.Forms

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts one day per matching row of tipo 'X' in gdtAUSENTISMOSc for this employee inside a
    ''' date window and stores the count in DIASX. When DIASX is not captured and PagoVigencia is
    ''' anything but "NO", DIASX is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PPERIODO As CLS_PERIODO = mPERIODO
            Dim mDIASx As Integer = 0

            ' A captured concept bypasses the calculation entirely, and Cap1 becomes the total
            ' even when Cap1 is zero.
            If gCONCEPTOS("DIASX").Capturado Then

                gCONCEPTOS("DIASX").Total = gCONCEPTOS("DIASX").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO_AUSENTISMOS As String
                    Dim mFECHA_INICIAL As DateTime
                    Dim mFECHA_FINAL As DateTime
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the period's own start and end.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHA_INICIAL = PPERIODO.FechaCorteInicial()
                        mFECHA_FINAL = PPERIODO.FechaCorteFinal()
                    Else
                        mFECHA_INICIAL = PPERIODO.FechaInicial
                        mFECHA_FINAL = PPERIODO.FechaFinal()
                    End If
                    ' If the employee's last movement falls inside the window, counting starts
                    ' from that movement. For a window of days 1 to 15 with a movement on day 10,
                    ' only rows from day 10 to day 15 are counted.
                    If (gTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL) And (gTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                        mFECHA_INICIAL = gTRABAJADOR.FechaUltimoMov()
                    End If
                    mFILTRO_AUSENTISMOS = "(cve146='" + gTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                    ' The total is the number of rows the filter returns, not a sum of any column,
                    ' so each matching row adds exactly one day.
                    mDIASx = gdtAUSENTISMOSc.Select(mFILTRO_AUSENTISMOS).Length
                    gCONCEPTOS("DIASX").Total = mDIASx
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as the DIASX count, but against gdtVACACIONES with CLAVE_AUSENTISMO
    ''' 'V', using TipoCorteVacaciones to pick the window, and it runs whatever PagoVigencia holds.
    ''' c_DIAS_DiasVacaciones also writes DVAC, so whichever runs later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PPERIODO As CLS_PERIODO = mPERIODO
            Dim mDVAC As Integer = 0
            If gCONCEPTOS("DVAC").Capturado Then

                gCONCEPTOS("DVAC").Total = gCONCEPTOS("DVAC").Cap1

            Else

                Dim mFILTRO_AUSENTISMOS As String
                Dim mFECHA_INICIAL As DateTime
                Dim mFECHA_FINAL As DateTime
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFECHA_INICIAL = PPERIODO.FechaCorteInicial()
                    mFECHA_FINAL = PPERIODO.FechaCorteFinal()
                Else
                    mFECHA_INICIAL = PPERIODO.FechaInicial
                    mFECHA_FINAL = PPERIODO.FechaFinal()
                End If
                If (gTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL) And (gTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                    mFECHA_INICIAL = gTRABAJADOR.FechaUltimoMov()
                End If
                mFILTRO_AUSENTISMOS = "(CLAVE_TRABAJADOR='" + gTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mDVAC = gdtVACACIONES.Select(mFILTRO_AUSENTISMOS).Length
                gCONCEPTOS("DVAC").Total = mDVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out DNOM from days worked, minus vacation and other discounted days, plus SEPD. It
    ''' reads DVAC, DIASC, SEPD, DVIG and the absence concepts as they stand, so those must already
    ''' hold this period's values.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTrabajados As Double = 0
        Dim mDiasAusentismo As Double = 0
        Dim DAUS As Double = 0
        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("DNOM").Capturado Then

                gCONCEPTOS("DNOM").Total = gCONCEPTOS("DNOM").Cap1
                ' A captured DNOM also overwrites DVIG with the same Cap1, keeping the two in
                ' step.
                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DNOM").Cap1
            Else
                ' DNOM copies DVIG's current Total, which equals DVIG's Cap1 only if
                ' c_DVIG_DiasTrabajados has already run.
                If gCONCEPTOS("DVIG").Capturado Then
                    gCONCEPTOS("DNOM").Total = gCONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then 'Pago vigencia
                        ' In this branch mDiasTrabajados and mDiasAusentismo are still 0, so the
                        ' result reduces to DiasTrabajados minus DVAC plus SEPD. For example, 15 -
                        ' 3 + 2.5 = 14.5.
                        gCONCEPTOS("DNOM").Total = gTRABAJADOR.DiasTrabajados() - gCONCEPTOS("DVAC").Total
                        DAUS = gCONCEPTOS("DNOM").Total
                        gCONCEPTOS("DNOM").Total = DAUS - (mDiasTrabajados + mDiasAusentismo) + gCONCEPTOS("SEPD").Total
                    Else
                        ' Worked example: DiasTrabajados 15 and SEPD 2.5 give 17.5; DVAC 3 and
                        ' DIASC 0 give 3; DNOM is then 14.5 before absences are taken off.
                        DAUS = gTRABAJADOR.DiasTrabajados + gCONCEPTOS("SEPD").Total
                        mDiasTrabajados = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total
                        gCONCEPTOS("DNOM").Total = DAUS - mDiasTrabajados
                        ' This first clamp happens before absences are subtracted, so the absence
                        ' step always starts from zero or more.
                        If gCONCEPTOS("DNOM").Total < 0 Then gCONCEPTOS("DNOM").Total = 0
                        ' Each absence concept's Total is copied into its Cap1, so the DAUS Cap1
                        ' sum below matches the Total sum. c_DAUS_DiasAusentismos and
                        ' c_DINCAP_DiasIncapacidad treat a nonzero Cap1 as an override, so a later
                        ' call to either keeps these values.
                        gCONCEPTOS("DIASF").Cap1 = gCONCEPTOS("DIASF").Total
                        gCONCEPTOS("DINCAP").Cap1 = gCONCEPTOS("DINCAP").Total
                        gCONCEPTOS("DIASM").Cap1 = gCONCEPTOS("DIASM").Total
                        gCONCEPTOS("DIAST").Cap1 = gCONCEPTOS("DIAST").Total
                        gCONCEPTOS("DIASO").Cap1 = gCONCEPTOS("DIASO").Total
                        gCONCEPTOS("DIASP").Cap1 = gCONCEPTOS("DIASP").Total
                        gCONCEPTOS("DIASR").Cap1 = gCONCEPTOS("DIASR").Total
                        gCONCEPTOS("DIASS").Cap1 = gCONCEPTOS("DIASS").Total
                        gCONCEPTOS("DAUS").Cap1 = gCONCEPTOS("DINCAP").Cap1 + gCONCEPTOS("DIASM").Cap1 + gCONCEPTOS("DIAST").Cap1 +
                          gCONCEPTOS("DIASF").Cap1 + gCONCEPTOS("DIASO").Cap1 + gCONCEPTOS("DIASP").Cap1 +
                          gCONCEPTOS("DIASR").Cap1 + gCONCEPTOS("DIASS").Cap1
                        ' DAUS.Total becomes the sum of the eight absence concepts; for example,
                        ' DIASF 1 plus DINCAP 1 gives 2 when the rest are zero.
                        gCONCEPTOS("DAUS").Total = gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total +
                            gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total +
                            gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                        gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total +
                                                gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total +
                                                gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                        ' Continuing the example, 14.5 - 2 = 12.5. A negative result is caught by
                        ' the clamp that follows.
                        gCONCEPTOS("DNOM").Total = gCONCEPTOS("DNOM").Total - gCONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' This clamp applies to every branch, including a captured Cap1 or a copied DVIG that
            ' is negative.
            If gCONCEPTOS("DNOM").Total < 0 Then gCONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            gCONCEPTOS = mCONCEPTOS
            ' Every concept in the collection is visited, and "49" is matched by key like any
            ' other.
            For Each XCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim mCLAVE_CONCEPTO As String = XCONCEPTO.Clave.Trim & ","
                ' Each key is searched with a comma on both sides, so ConceptosPrevisionSocial is
                ' expected to list keys each followed by a comma. Only perceptions (type "P")
                ' count, and their totals are added onto whatever "49" already holds, because it
                ' is not reset here.
                If (InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), "," & mCLAVE_CONCEPTO) And XCONCEPTO.TipoConcepto.Trim = "P") Then
                    gCONCEPTOS("49").Total += XCONCEPTO.Total
                End If
            Next
            ' EX49 receives the accumulated 49 total, so it also carries whatever 49 held before
            ' this call.
            gCONCEPTOS("EX49").Total = gCONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC from the employee's DiasVacaciones unless DVAC was captured. In both branches a
    ''' zero value leaves DVAC untouched, so an earlier result, for example from
    ''' c_DVAC_DiasDeVacaciones, survives.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DE 1.3
        Try
            Dim mDIAS_VACACIONES As Integer
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("DVAC").Capturado Then
                If gCONCEPTOS("DVAC").Cap1 <> 0 Then
                    gCONCEPTOS("DVAC").Total = gCONCEPTOS("DVAC").Cap1
                End If
            Else
                mDIAS_VACACIONES = gTRABAJADOR.DiasVacaciones
                If mDIAS_VACACIONES > 0 Then
                    gCONCEPTOS("DVAC").Total = mDIAS_VACACIONES
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG as days worked minus the DVAC, DIASC and DPXP totals, floored at zero, unless
    ''' DVIG was captured.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS_DESCUENTO_POR_CICLO As Double = 0
        Dim mDiasAusentismo As Double = 0
        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("DVIG").Capturado Then

                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DVIG").Cap1

            Else
                ' Worked example: DVAC 3, DIASC 1 and DPXP 0 give 4, so 15 days worked yields a
                ' DVIG of 11.
                mDIAS_DESCUENTO_POR_CICLO = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DPXP").Total
                ' Only DIASF, DIASO, DIASP, DIASR and DIASS are summed here. DINCAP, DIASM and
                ' DIAST are not part of this test.
                mDiasAusentismo = (gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total +
                                             gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total)
                gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados - mDIAS_DESCUENTO_POR_CICLO
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' For a period whose category starts with "Q", DVIG is reset to the full
                    ' DiasTrabajados if those absences exceed the days worked. With 15 days worked
                    ' and 16 absence days, DVIG becomes 15 and the discount is dropped.
                    If Mid(gPERIODO.Categoria, 1, 1) = "Q" And (mDiasAusentismo > gTRABAJADOR.DiasTrabajados()) Then
                        gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados()
                    End If

                End If
                ' The floor keeps DVIG at zero or above. For example, 2 days worked with 4
                ' discounted days gives 0, not -2.
                If gCONCEPTOS("DVIG").Total < 0 Then gCONCEPTOS("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets SEPD from DNOM and DVIG and also rewrites DAUS, so it must run after those totals are
    ''' final and before anything that relies on SEPD or DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            ' Cap1 and Total come from different sources: DNOM divided by 6 and DVIG divided by 6.
            ' For example, a DVIG of 12 gives a Total of 2.
            gCONCEPTOS("SEPD").Cap1 = gCONCEPTOS("DNOM").Total / 6
            gCONCEPTOS("SEPD").Total = gCONCEPTOS("DVIG").Total / 6
            ' A period whose Dias equals 7 gets zero in both fields, whatever the division
            ' produced.
            If gPERIODO.Dias = 7 Then
                gCONCEPTOS("SEPD").Cap1 = 0
                gCONCEPTOS("SEPD").Total = 0
            End If
            ' DAUS is overwritten here: with the sum of the eight absence totals when PagoVigencia
            ' is "NO", otherwise with 7. This replaces any DAUS written earlier.
            If gPARAMS02.PagoVigencia = "NO" Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total +
                                                        gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total +
                                                        gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
            Else
                gCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads DAUS from Cap1 if it is nonzero or captured, otherwise from the employee's
    ''' DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DE 1.3
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 wins even when the concept is not captured. After c_DNOM_DiasDeNomina
            ' has filled DAUS.Cap1, this keeps that sum.
            If gCONCEPTOS("DAUS").Cap1 <> 0 Or gCONCEPTOS("DAUS").Capturado Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DAUS").Cap1
            Else
                gCONCEPTOS("DAUS").Total = gTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'PE' in the employee's own absence table that fall inside the period
    ''' dates and stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DE 1.3
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim mFILTRO_AUSENTISMOS As String
        Dim mDIAS_PERMISO_ESPECIAL As Integer
        Dim mDT_AUSENTISMOS As DataTable
        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO
            '----------------------Obtine ausentismos del periodo
            mDT_AUSENTISMOS = gTRABAJADOR.GetAusentismos()
            ' With no table the count stays 0, so DPE is still written, as 0.
            If Not mDT_AUSENTISMOS Is Nothing Then
                ' Unlike the other filters in this class, the dates here use #MM/dd/yyyy# literals
                ' against fecha_ausentismo.
                mFILTRO_AUSENTISMOS = "(fecha_ausentismo>=#" & Format(gPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(gPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('PE'))"
                mDIAS_PERMISO_ESPECIAL = mDT_AUSENTISMOS.Select(mFILTRO_AUSENTISMOS).Length
            End If
            gCONCEPTOS("DPE").Total = mDIAS_PERMISO_ESPECIAL

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies DiasDescanso straight into DDESC. No capture check is made, so a captured value is
    ''' always replaced.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DE 1.3
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same override rule as DAUS: a nonzero or captured Cap1 wins, otherwise the
    ''' employee's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DE 1.3
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("DINCAP").Cap1 <> 0 Or gCONCEPTOS("DINCAP").Capturado Then
                gCONCEPTOS("DINCAP").Total = gCONCEPTOS("DINCAP").Cap1
            Else
                gCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds eight contribution amounts into PIMSP and stores two of them separately in PROIV and
    ''' PROCV. It depends on DAUS and DINCAP already being set and on the shared percentage and
    ''' employer-registration tables.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim UPF As Double
        Dim TOPE_SD As Double
        Dim TOPE_SDX3 As Double
        Dim mDIAS_DEL_PERIODO As Integer
        Dim mPorc_CFP As Double
        Dim mPorc_CPP As Double
        Dim mPorc_PDP As Double
        Dim mPorc_CRPP As Double
        Dim mIVP As Double
        Dim mGuard_st As Double
        Dim mIVST As Double
        Dim mCVPT As Double
        Dim mPorcRT As Double
        Dim mMaxEntero As Integer
        Dim mDiasAus As Integer
        Dim mDiasIncap As Integer
        Dim mDT_PORC_IMSS As DataRow()
        Dim mDR_PORC_IMSS As DataRow
        Dim mDT_REG_PAT As DataRow()
        Dim mDR_REG_PAT As DataRow
        Dim mCVP As Double
        Dim mCFP As Double
        Dim mCPP As Double
        Dim mPDP As Double
        Dim mCRP As Double
        Dim mRT As Double
        Dim mIV As Double
        Dim mGUARDERIAS As Double
        Try
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS
            ' The base UPF is UMA_Diario when PIMSP's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf.
            UPF = CDbl(IIf(gCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Both ceilings scale from UPF: with UPF 100, TOPE_SD is 2500 and TOPE_SDX3 is 300.
            TOPE_SD = UPF * 25
            TOPE_SDX3 = UPF * 3
            mDIAS_DEL_PERIODO = gPERIODO.Dias
            mMaxEntero = 0
            '-------------------Obtiene laos procentajes del imss
            mDT_PORC_IMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If mDT_PORC_IMSS.Length > 0 Then
                mDR_PORC_IMSS = mDT_PORC_IMSS(0)
                mPorc_CFP = mDR_PORC_IMSS.Item("cfp")
                mPorc_CPP = mDR_PORC_IMSS.Item("cpp")
                mPorc_PDP = mDR_PORC_IMSS.Item("pdp")
                mPorc_CRPP = mDR_PORC_IMSS.Item("crpp")
                mIVP = mDR_PORC_IMSS.Item("ivp")
                mGuard_st = mDR_PORC_IMSS.Item("guard")
                mIVST = mDR_PORC_IMSS.Item("ivst")
                ' Only cvp is checked for a database null, which it treats as 0.
                mCVPT = CType(IIf(Not IsDBNull(mDR_PORC_IMSS.Item("cvp")), mDR_PORC_IMSS.Item("cvp"), 0), Double)
            End If
            ' Incapacity days are taken out of DAUS so they are not subtracted twice below. DAUS 3
            ' with DINCAP 1 gives 2.
            mDiasAus = gCONCEPTOS("DAUS").Total - gCONCEPTOS("DINCAP").Total
            mDiasIncap = gCONCEPTOS("DINCAP").Total
            ' The first matching registration row supplies RIESGO_TRABAJO; with no row the rate is
            ' 0.
            mDT_REG_PAT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If mDT_REG_PAT.Length > 0 Then
                mDR_REG_PAT = mDT_REG_PAT(0)
                mPorcRT = CType(mDR_REG_PAT.Item("RIESGO_TRABAJO"), Double)
            Else
                mPorcRT = 0
            End If

            ' CFP is based on UPF rather than the employee's salary, and only incapacity days
            ' reduce its day count.
            mCFP = UPF * (mDIAS_DEL_PERIODO + mMaxEntero - mDiasIncap) * (mPorc_CFP / 100)


            ' CPP applies only to the part of SueldoIntegrado above TOPE_SDX3. With 400 against
            ' 300 over 14 days, the base is 100 × 14 × the rate.
            If mTRABAJADOR.SueldoIntegrado > TOPE_SDX3 Then
                mCPP = (mTRABAJADOR.SueldoIntegrado - TOPE_SDX3) * (mDIAS_DEL_PERIODO + mMaxEntero - mDiasIncap) * (mPorc_CPP / 100)
            Else
                mCPP = 0
            End If
            mPDP = mTRABAJADOR.SueldoIntegrado * (mDIAS_DEL_PERIODO + mMaxEntero - mDiasIncap) * (mPorc_PDP / 100)
            mCRP = mTRABAJADOR.SueldoIntegrado * (mDIAS_DEL_PERIODO + mMaxEntero - mDiasIncap) * (mPorc_CRPP / 100)
            ' RT, IV, the guarderias amount and CVP reduce days by both incapacity and other
            ' absences. With 15 days, DINCAP 1 and 2 other days, that leaves 12.
            mRT = mTRABAJADOR.SueldoIntegrado * (mDIAS_DEL_PERIODO + mMaxEntero - (mDiasIncap + mDiasAus)) * (mPorcRT / 100)
            ' At or above TOPE_SD the base becomes UPF × mIVST instead of the salary. This branch
            ' leaves out mMaxEntero, which is 0 here anyway.
            If mTRABAJADOR.SueldoIntegrado >= TOPE_SD Then
                mIV = (UPF * mIVST) * (mDIAS_DEL_PERIODO - (mDiasIncap + mDiasAus)) * (mIVP / 100)
            Else
                mIV = (mTRABAJADOR.SueldoIntegrado) * (mDIAS_DEL_PERIODO + mMaxEntero - (mDiasIncap + mDiasAus)) * (mIVP / 100)

            End If
            mGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (mDIAS_DEL_PERIODO + mMaxEntero - (mDiasIncap + mDiasAus)) * (mGuard_st / 100)
            If mTRABAJADOR.SueldoIntegrado >= TOPE_SD Then
                mCVP = (UPF * mIVST) * (mDIAS_DEL_PERIODO + mMaxEntero - (mDiasIncap + mDiasAus)) * (mCVPT / 100)
            Else
                mCVP = (mTRABAJADOR.SueldoIntegrado) * (mDIAS_DEL_PERIODO + mMaxEntero - (mDiasIncap + mDiasAus)) * (mCVPT / 100)
            End If

            ' PROIV and PROCV hold just the IV and CVP parts, while PIMSP is the sum of all eight
            ' amounts.
            gCONCEPTOS("PROIV").Total = mIV
            gCONCEPTOS("PROCV").Total = mCVP
            gCONCEPTOS("PIMSP").Total = (mCFP + mCPP + mPDP + mCRP + mRT + mIV + mGUARDERIAS + mCVP)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            ' The month length comes from the period's start date, so a period spanning two months
            ' is judged by its first month.
            Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            Dim mDiasAus As Integer
            Dim mDIAS_EXTRAS As Integer = 0
            '--------------Checa si se paga doble
            ' si hay dias extra, entonces se debe de pagar doble
            '-----Debe tener 31 dias en el peridodo y ser qna ultimo, 
            '-----se debe tener activo el parametro de pago por confianza
            '-----el trabajador debe ser un trabajador confianza
            ' para que un trabajador sea confianza, debe de iniciar con el caracter C en su tipo de trabajador, ej: M,CT,C3,C2,Cs,Ct 
            If (mDiasDelMes = 31) And (Mid(gPERIODO.Categoria, 1, 1) = "Q") And (gPERIODO.IsMesFin()) And (Mid(gTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And (gPARAMS02.PagoConfianza = True) Then
                mDIAS_EXTRAS = 1
            End If
            mDiasAus = gCONCEPTOS("DAUS").Total
            'AQUI DEVOLVIA 1 PORQUE EL CTA SE LE PAGA DOBLE SUS DIAS DE INFONAVIT PORQUE AGARRA 01 DE PROVISION INF DOBLE PORQUE AGARRA
            'EL 31
            gCONCEPTOS("PINFP").Total = (gTRABAJADOR.SueldoIntegrado) * (gPERIODO.Dias + mDIAS_EXTRAS - mDiasAus) * (5 / 100)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Multiplies a yearly dias_aguinaldo factor, prorated over 365 days, by DNOM plus DPEND and
    ''' the daily salary. The factor is looked up by employee type and seniority.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DE 1.3
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDR_TIPO_INTEGRACION As DataRow()
        Dim mPROV_AGUINALDO As Double
        Dim ANTIGUEDAD As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            ' Seniority is the completed years of service, and 1 is added. Someone hired in
            ' December whose period ends the following January gets 1.
            ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is compared to the antiguedad column as a quoted string.
            mDR_TIPO_INTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANTIGUEDAD & "'")

            ' With no matching row, mPROV_AGUINALDO stays 0 and PROAG is set to 0.
            If mDR_TIPO_INTEGRACION.Length > 0 Then
                ' Worked example: 15 dias_aguinaldo, DNOM 14 plus DPEND 1 and SueldoDiario 200
                ' give 15/365 × 15 × 200 ≈ 123.29.
                mPROV_AGUINALDO = ((CInt(mDR_TIPO_INTEGRACION(0)("dias_aguinaldo")) / 365) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If
            gCONCEPTOS("PROAG").Total = mPROV_AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

End Class
