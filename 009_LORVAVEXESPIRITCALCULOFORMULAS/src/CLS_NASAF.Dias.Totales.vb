' Computes a worker's day counts for a period, and the exempt and deductible amounts derived from
' them, by filling the Total and Cap1 of keyed entries in the concepts collection. The counting
' functions filter the shared absence tables (gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES, or the
' worker's own absence table) over a cut window chosen by gPARAMS02. The aggregating functions
' then read those results: DAUS, DVIG, DNOM and SEPD read the counters, 49 reads DNOM, EXEN reads
' each concept's Exento, and EXDED/EXNDE read EXEN. Callers must therefore run the counters before
' the aggregates. Any exception is shown in a message box and swallowed, and no function sets a
' return value.
#Region "IMPORTS"

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES


#End Region

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

#Region "FORMULAS"

#Region "REGLAS DE NEGOCIO"

#Region "REGLAS DE NEGOCIO"

    ''' <summary>
    ''' Counts one record in gdtFALTAS with tipo 'R' as one day, for the worker inside the cut
    ''' window. A captured value wins over the count. The result goes to both Cap1 and Total,
    ''' because DAUS sums both fields.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0
            Dim mFALTAS As Integer = 0

            ' Capturado marks a value entered by hand. Cap1 is then copied to Total as is, with no
            ' cap and no query.
            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
            Else
                ' When PagoVigencia is not "NO", neither field is touched, so DIASR keeps whatever
                ' values it already had.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mCORTE_INICIAL As Date
                    Dim mCORTE_FINAL As Date

                    ' Cut type "A" uses the period's cut dates; any other value uses the period's
                    ' own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mCORTE_INICIAL = X.FechaCorteInicial
                        mCORTE_FINAL = X.FechaCorteFinal
                    Else
                        mCORTE_INICIAL = X.FechaInicial
                        mCORTE_FINAL = X.FechaFinal
                    End If

                    ' A last movement date (FechaUltimoMov) inside the window moves the start up
                    ' to it, so earlier records are not counted. For example, with a window of 1st
                    ' to 15th and a movement on the 10th, only the 10th to 15th count. A date
                    ' outside the window leaves the window unchanged.
                    If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                    ' The dates are inserted into the filter as text in dd/MM/yyyy form and
                    ' compared against fha194. The worker key is trimmed before it goes into the
                    ' filter.
                    mQuery = "(cve146='" & W.Clave.Trim & "') and (fha194>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mTOTAL = gdtFALTAS.Select(mQuery).Length

                    ' For payroll type "1" the count is capped at 6. For example, 8 matching rows
                    ' give 6; other payroll types keep all 8.
                    If W.ClaveTipoNomina.Trim = "1" And mTOTAL > 6 Then mTOTAL = 6

                    CONCEPTOS.Item("DIASR").Cap1 = mTOTAL
                    CONCEPTOS.Item("DIASR").Total = mTOTAL
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as DIASR, with tipo 'S' in gdtFALTAS, the same cap of 6 for payroll type "1",
    ''' and the result written to both Cap1 and Total of DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0
            Dim mFALTAS As Integer = 0

            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mCORTE_INICIAL As Date
                    Dim mCORTE_FINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mCORTE_INICIAL = X.FechaCorteInicial
                        mCORTE_FINAL = X.FechaCorteFinal
                    Else
                        mCORTE_INICIAL = X.FechaInicial
                        mCORTE_FINAL = X.FechaFinal
                    End If

                    ' Moves the window start to the last movement date when that date lies inside
                    ' the window, as in DIASR.
                    If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                    mQuery = "(cve146='" & W.Clave.Trim & "') and (fha194>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mTOTAL = gdtFALTAS.Select(mQuery).Length

                    If W.ClaveTipoNomina.Trim = "1" And mTOTAL > 6 Then mTOTAL = 6

                    CONCEPTOS.Item("DIASS").Cap1 = mTOTAL
                    CONCEPTOS.Item("DIASS").Total = mTOTAL
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS, for Cap1 and for Total
    ''' separately. Only runs when PagoVigencia is "NO", and has no captured-value path. Those five
    ''' concepts must already be filled, or stale values are summed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim mCORTE_INICIAL As Date
                Dim mCORTE_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mCORTE_INICIAL = X.FechaCorteInicial
                    mCORTE_FINAL = X.FechaCorteFinal
                Else
                    mCORTE_INICIAL = X.FechaInicial
                    mCORTE_FINAL = X.FechaFinal
                End If

                If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                ' Cap1 and Total are summed on their own, so a captured counter whose Cap1 differs
                ' from its Total gives DAUS two different values.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's own absences of type 'PE' within the period's start and end dates; it
    ''' ignores the cut type, the captured flag and PagoVigencia.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTABLA As DataTable
            Dim mQuery As String
            Dim mNUMREG As Integer

            ' When GetAusentismos returns Nothing, mNUMREG keeps its default of 0, and DPE.Total
            ' is set to 0.
            mTABLA = W.GetAusentismos
            If mTABLA IsNot Nothing Then
                ' This filter uses DataTable date literals between # signs in MM/dd/yyyy order,
                ' unlike the text dates in the other queries.
                mQuery = "(fecha_ausentismo>=#" & Format(X.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(X.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mNUMREG = mTABLA.Select(mQuery).Length
            End If
            CONCEPTOS.Item("DPE").Total = mNUMREG
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' in the cut window. Only Total is set, so Cap1
    ''' keeps its previous value unless the concept was captured.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0

            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim mCORTE_INICIAL As Date
                Dim mCORTE_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mCORTE_INICIAL = X.FechaCorteInicial
                    mCORTE_FINAL = X.FechaCorteFinal
                Else
                    mCORTE_INICIAL = X.FechaInicial
                    mCORTE_FINAL = X.FechaFinal
                End If

                ' Moves the window start to the last movement date when that date lies inside the
                ' window.
                If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov


                mQuery = "(cve146='" & W.Clave.Trim & "') and (fha194>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                mTOTAL = gdtAUSENTISMOSc.Select(mQuery).Length
                CONCEPTOS.Item("DIASC").Total = mTOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' for the worker in the cut window, under the same
    ''' captured and PagoVigencia rules as DIASC. Only Total is written.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0

            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mCORTE_INICIAL As Date
                    Dim mCORTE_FINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mCORTE_INICIAL = X.FechaCorteInicial
                        mCORTE_FINAL = X.FechaCorteFinal
                    Else
                        mCORTE_INICIAL = X.FechaInicial
                        mCORTE_FINAL = X.FechaFinal
                    End If


                    ' Moves the window start to the last movement date when that date lies inside
                    ' the window.
                    If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                    mQuery = "(cve146='" & W.Clave.Trim & "') and (fha194>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mTOTAL = gdtAUSENTISMOSc.Select(mQuery).Length
                    CONCEPTOS.Item("DDESC").Total = mTOTAL
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' in the cut window, under the same rules as DDESC.
    ''' The result is written to DIASX.Total only.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0

            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mCORTE_INICIAL As Date
                    Dim mCORTE_FINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mCORTE_INICIAL = X.FechaCorteInicial
                        mCORTE_FINAL = X.FechaCorteFinal
                    Else
                        mCORTE_INICIAL = X.FechaInicial
                        mCORTE_FINAL = X.FechaFinal
                    End If


                    ' Moves the window start to the last movement date when that date lies inside
                    ' the window.
                    If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                    mQuery = "(cve146='" & W.Clave.Trim & "') and (fha194>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mTOTAL = gdtAUSENTISMOSc.Select(mQuery).Length
                    CONCEPTOS.Item("DIASX").Total = mTOTAL

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES, matching CLAVE_TRABAJADOR, FECHA and
    ''' CLAVE_AUSENTISMO 'V'. Unlike the other counters it runs whatever PagoVigencia is set to.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mQuery As String
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X As CLS_PERIODO = mPERIODO
            Dim mTOTAL As Integer = 0

            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else

                Dim mCORTE_INICIAL As Date
                Dim mCORTE_FINAL As Date

                ' The window comes from TipoCorteVacaciones, not TipoCorteAusentismo, so vacations
                ' can use a different cut than absences.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mCORTE_INICIAL = X.FechaCorteInicial
                    mCORTE_FINAL = X.FechaCorteFinal
                Else
                    mCORTE_INICIAL = X.FechaInicial
                    mCORTE_FINAL = X.FechaFinal
                End If


                ' The last movement date moves the start forward here too, as in the absence
                ' counters.
                If W.FechaUltimoMov >= mCORTE_INICIAL And W.FechaUltimoMov <= mCORTE_FINAL Then mCORTE_INICIAL = W.FechaUltimoMov

                mQuery = "(CLAVE_TRABAJADOR='" & W.Clave.Trim & "') and (FECHA>='" & Format(mCORTE_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(mCORTE_FINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mTOTAL = gdtVACACIONES.Select(mQuery).Length
                CONCEPTOS.Item("DVAC").Total = mTOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG from the worker's DiasTrabajados minus vacation, paid-leave and DPXP days, then
    ''' floors the result at 0. DVAC, DIASC, DPXP and the five incidence counters must already hold
    ''' their Totals.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim W As CLS_TRABAJADORc
        Dim X As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIASAUS As Double = 0
        Dim mDIASINC As Double = 0

        Try

            W = mTRABAJADOR
            X = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                mDIASAUS = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total
                mDIASINC = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                ' Example: 15 days worked, DVAC 2, DIASC 1 and DPXP 0 give DVIG 12.
                CONCEPTOS.Item("DVIG").Total = W.DiasTrabajados - mDIASAUS

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period whose Categoria starts with "Q", DVIG is set to 15 when
                    ' DIASF+DIASO+DIASP+DIASR+DIASS reach 15 or more. The incidence sum affects
                    ' nothing else here.
                    If Mid(X.Categoria, 1, 1) = "Q" And mDIASINC >= 15 Then CONCEPTOS.Item("DVIG").Total = 15
                End If

                If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & W.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives DNOM, the day count used by SEPD and 49, choosing the first case that applies. A
    ''' captured DNOM is also copied into DVIG. A captured DVIG is copied into DNOM. With
    ''' PagoVigencia "SI", DNOM is days worked minus DVAC plus SEPD, because both sums are still 0
    ''' at that point. Otherwise DNOM comes from the full absence deduction.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim W As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIASAUS As Double = 0
        Dim mDIASINC As Double = 0
        Dim mDIASTRABAJADOS As Double = 0

        Try

            W = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DNOM").Capturado Then
                ' Writes DVIG too, so a later DVIG calculation or SEPD sees the same value.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1

            ElseIf CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                CONCEPTOS.Item("DNOM").Total = W.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                mDIASTRABAJADOS = CONCEPTOS.Item("DNOM").Total
                CONCEPTOS.Item("DNOM").Total = mDIASTRABAJADOS - (mDIASAUS + mDIASINC) + CONCEPTOS.Item("SEPD").Total
            Else
                ' SEPD is read here before c_SEPD_SeptimoDia updates it from DNOM, so whichever
                ' ran last for this worker determines the SEPD value used.
                mDIASTRABAJADOS = W.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                mDIASAUS = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                mDIASINC = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                ' Example: 14 days worked plus SEPD 2, less DVAC 1 and DIASC 0, gives 15.
                ' Subtracting DAUS 3 (DIASF 2 and DIASR 1) then leaves DNOM 12.
                CONCEPTOS.Item("DNOM").Total = mDIASTRABAJADOS - mDIASAUS
                ' This floor applies before DAUS is subtracted; the floor after the If block
                ' catches a negative result from that subtraction.
                If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0

                ' Copies each incidence Total into its Cap1, so both DAUS sums below are built
                ' from the same numbers.
                CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total

                ' DAUS here also includes DINCAP, DIASM and DIAST, which c_DAUS_DiasDeAusentismos
                ' leaves out, so this overwrites that function's result.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total

            End If

            ' Every branch, including the captured ones, ends with DNOM floored at 0.
            If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & W.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the seventh-day share SEPD from the day counts. Cap1 is DNOM/6 and Total is DVIG/6, so
    ''' DNOM and DVIG must be computed first. For example, DNOM 12 and DVIG 12 both give 2.
    ''' </summary>
    Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim W As CLS_TRABAJADORc
        Dim X As CLS_PERIODO
        Dim XD As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            W = mTRABAJADOR
            X = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                ' XD takes DNOM/6 or DVIG/6 depending on PagoVigencia, but it feeds none of the
                ' values stored below.
                XD = CONCEPTOS.Item("DNOM").Total / 6
            Else
                XD = CONCEPTOS.Item("DVIG").Total / 6
            End If

            CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6
            CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6

            ' Periods of exactly 7 days get no seventh-day share; both fields are reset to 0.
            If X.Dias = 7 Then
                CONCEPTOS.Item("SEPD").Cap1 = 0
                CONCEPTOS.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS is recomputed from all eight incidence counters.
            ' Otherwise it is set to the fixed value 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            Else
                CONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & W.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds up the social-welfare perceptions into 49.Total, then caps its exempt part EX49 at a
    ''' limit based on days. The limit is the daily UMA, or the daily minimum wage, times DNOM plus
    ''' DPEND, truncated to a whole amount.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim X As Integer
        Dim mLIMITE As Double
        Dim C As CLS_CONCEPTO
        Dim mCLAVE As String

        Try
            CONCEPTOS = mCONCEPTOS
            ' X is an Integer, so the day sum is rounded to a whole number when it is stored.
            X = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            ' AplicaUma "SI" on concept 49 selects UMA_Diario; any other value selects
            ' SalarioMinimoDf. For example, a daily rate of 100.5 over 7 days gives 703.5, which
            ' truncates to 703.
            mLIMITE = Decimal.Truncate(CDbl(IIf(CONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * X)

            For Each C In mCONCEPTOS
                mCLAVE = C.Clave.Trim & ","
                ' A key matches only when it is a whole entry of ConceptosPrevisionSocial followed
                ' by a comma, so the last entry in the list also needs a trailing comma. Only
                ' perception concepts ("P") count.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCLAVE) > 0) And C.TipoConcepto.Trim = "P" Then
                    ' The += adds to whatever 49.Total already holds, so running this more than
                    ' once on the same collection counts the amounts again.
                    CONCEPTOS.Item("49").Total += C.Total
                End If
            Next

            ' The exempt share of 49 is the accumulated amount, capped at the computed limit.
            CONCEPTOS.Item("EX49").Total = CONCEPTOS.Item("49").Total
            ' Example: an accumulated 900 against a limit of 703 leaves EX49 at 703; an
            ' accumulated 500 stays 500.
            If CONCEPTOS.Item("EX49").Total > mLIMITE Then CONCEPTOS.Item("EX49").Total = mLIMITE

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Totals the Exento amounts of all perception concepts with a nonzero Total, plus concept 49
    ''' whatever its type or total, and stores the sum in EXEN.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Dim mEXENTO As Double

        Try

            mEXENTO = 0

            For Each C In mCONCEPTOS
                If (C.TipoConcepto.Trim = "P" And C.Total <> 0) Or (C.Clave.Trim = "49") Then mEXENTO += C.Exento
            Next

            ' EXEN is always overwritten; it is never added to a previous value.
            mCONCEPTOS.Item("EXEN").Total = mEXENTO

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible share, FactorSubcidio percent of it, and the non-deductible
    ''' remainder. EXEN must be computed first.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPROCENTAJE_EX_DE As Double
        Dim mDEDUCIBLE As Double
        Dim mNODEDUCIBLE As Double

        Try
            CONCEPTOS = mCONCEPTOS
            ' A factor of 0 skips the split, leaving EXDED and EXNDE with their previous values.
            If Not gPARAMS02.FactorSubcidio = 0 Then
                mPROCENTAJE_EX_DE = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 with a factor of 47 gives EXDED 470 and EXNDE 530.
                mDEDUCIBLE = CONCEPTOS.Item("EXEN").Total * mPROCENTAJE_EX_DE
                mNODEDUCIBLE = CONCEPTOS.Item("EXEN").Total - mDEDUCIBLE
                CONCEPTOS.Item("EXDED").Total = mDEDUCIBLE
                CONCEPTOS.Item("EXNDE").Total = mNODEDUCIBLE

            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole calculation to GENERA_PERCEPCION_GRAVADA_ with the same arguments; this
    ''' wrapper adds only the message box on error.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function
#End Region
#End Region
#End Region
End Class
