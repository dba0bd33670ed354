' Computes a worker's payroll day counts and tax groupings for one period. Each function writes
' its result into the shared concept collection under short keys, and none returns a value. The
' day counters first check whether the concept was captured; if it was, Cap1 becomes the total.
' Otherwise they count rows in an absence or vacation DataTable filtered by worker key and a date
' window. Later functions read totals that earlier ones wrote, so call order changes the results,
' and any exception is shown in a message box instead of being raised.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts one day per 'PE' row in the worker's own absence table whose fecha_ausentismo falls
    ''' within the period's pay dates, inclusive at both ends.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim tAusentismos As DataTable
        Dim cSelectAusentismo As String
        Dim Total As Integer = 0
        Try
            Trabajador = mTRABAJADOR
            Concepto = mCONCEPTOS
            Periodo = mPERIODO

            ' A captured concept takes its Cap1 as the total and skips counting. Every day counter
            ' below follows the same pattern.
            If Concepto("DPE").Capturado Then
                Concepto("DPE").Total = Concepto("DPE").Cap1
                Exit Function
            End If

            tAusentismos = Trabajador.GetAusentismos
            ' If the worker has no absence table, Total stays 0, so DPE is still set and ends at
            ' 0.
            If Not tAusentismos Is Nothing Then
                ' DataTable filter dates between # delimiters are read month-first, hence the
                ' MM/dd/yyyy format. A period from the 1st to the 15th of March gives bounds
                ' #03/01/…# and #03/15/…#.
                cSelectAusentismo = "(fecha_ausentismo>=#" & Format(Periodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' Select returns the matching rows and Length counts them, so two rows on the same
                ' date count as two days.
                Total = tAusentismos.Select(cSelectAusentismo).Length
            End If

            Concepto("DPE").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts type 'C' rows for this worker in the global absence table within the period window.
    ''' It does this only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO

            Dim Total As Integer
            Total = 0

            If Concepto("DIASC").Capturado Then
                Concepto("DIASC").Total = Concepto("DIASC").Cap1
                Exit Function
            End If

            ' For any PagoVigencia other than "NO", DIASC.Total is not written here and keeps
            ' whatever value it already had.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim cAusentismosVigentes As String
                Dim mFechaInicial, mFechaFinal As Date

                ' When TipoCorteAusentismo is "A", the window uses the period's cut-off dates; any
                ' other value uses the pay dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicial = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, counting starts at that
                ' date. With a window from the 1st to the 15th and a movement on the 10th, only
                ' the 10th through the 15th are counted.
                If (Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal) Then
                    mFechaInicial = Trabajador.FechaUltimoMov
                End If

                ' The key is trimmed before it is compared with cve146, and the date bounds are
                ' built day-first inside quotes, unlike the #-delimited form used for DPE.
                cAusentismosVigentes = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

                ' gdtAUSENTISMOSc holds rows for many workers, so only the cve146 condition limits
                ' the count to this one.
                Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(cAusentismosVigentes).Length
                Concepto("DIASC").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window and filter as the DIASC counter, but it counts rows of type 'D' and writes
    ''' DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO

            Dim Total As Integer
            Total = 0

            If Concepto("DDESC").Capturado Then
                Concepto("DDESC").Total = Concepto("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim cAusentismosVigentes As String
                Dim mFechaInicial, mFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicial = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If

                If (Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal) Then
                    mFechaInicial = Trabajador.FechaUltimoMov
                End If

                cAusentismosVigentes = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

                Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(cAusentismosVigentes).Length
                Concepto("DDESC").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window and filter as the DIASC counter, but it counts rows of type 'X' and writes
    ''' DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO

            Dim Total As Integer
            Total = 0

            If Concepto("DIASX").Capturado Then
                Concepto("DIASX").Total = Concepto("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim cAusentismosVigentes As String
                Dim mFechaInicial, mFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicial = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If

                If (Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal) Then
                    mFechaInicial = Trabajador.FechaUltimoMov
                End If

                cAusentismosVigentes = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

                Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(cAusentismosVigentes).Length
                Concepto("DIASX").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts 'V' rows in the global vacation table for this worker. Unlike the absence counters,
    ''' it runs whatever PagoVigencia is set to.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO

            Dim Total As Integer
            Total = 0

            If Concepto("DVAC").Capturado Then
                Concepto("DVAC").Total = Concepto("DVAC").Cap1
                Exit Function
            End If

            Dim cAusentismosVigentes As String
            Dim mFechaInicial, mFechaFinal As Date

            ' The cut-off choice here comes from TipoCorteVacaciones, not TipoCorteAusentismo.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaInicial = Periodo.FechaCorteInicial
                mFechaFinal = Periodo.FechaCorteFinal
            Else
                mFechaInicial = Periodo.FechaInicial
                mFechaFinal = Periodo.FechaFinal
            End If

            If (Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal) Then
                mFechaInicial = Trabajador.FechaUltimoMov
            End If

            ' The vacation table uses different column names: CLAVE_TRABAJADOR, FECHA and
            ' CLAVE_AUSENTISMO.
            cAusentismosVigentes = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            Total = MOD_TABLAS.gdtVACACIONES.Select(cAusentismosVigentes).Length
            Concepto("DVAC").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's 'V' rows in the anticipated-vacation table.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO

            Dim Total As Integer
            Total = 0

            If Concepto("DVAA").Capturado Then
                Concepto("DVAA").Total = Concepto("DVAA").Cap1
                Exit Function
            End If

            Dim cAusentismosVigentes As String
            Dim mFechaInicial, mFechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaInicial = Periodo.FechaCorteInicial
                mFechaFinal = Periodo.FechaCorteFinal
            Else
                mFechaInicial = Periodo.FechaInicial
                mFechaFinal = Periodo.FechaFinal
            End If

            If (Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal) Then
                mFechaInicial = Trabajador.FechaUltimoMov
            End If

            ' The filter has no date condition, so every anticipated-vacation row for the worker
            ' counts, whatever the period.
            cAusentismosVigentes = "(CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"

            Total = MOD_TABLAS.gdtVACACIONESANTI.Select(cAusentismosVigentes).Length
            ' The count is written to Cap1 as well as Total.
            Concepto("DVAA").Cap1 = Total
            Concepto("DVAA").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Worked days minus vacation, paid-leave and DPXP days. These totals must already be set when
    ''' this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS VIGENTES    ()(DVIG)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasDescontar As Double = 0
        Dim DiasNoDescontar As Double = 0
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Concepto = mCONCEPTOS
            If Concepto("DVIG").Capturado Then
                Concepto("DVIG").Total = Concepto("DVIG").Cap1
                Exit Function
            End If
            ' Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives DVIG 12.
            DiasDescontar = Concepto("DVAC").Total + Concepto("DIASC").Total + Concepto("DPXP").Total
            ' These absence totals are not subtracted; they matter only for the fortnightly cap
            ' below.
            DiasNoDescontar = Concepto("DIASF").Total + Concepto("DIASO").Total + Concepto("DIASP").Total + Concepto("DIASR").Total + Concepto("DIASS").Total
            Concepto("DVIG").Total = Trabajador.DiasTrabajados - DiasDescontar

            If gPARAMS02.PagoVigencia = "NO" Then
                ' For categories starting with "Q" in "NO" mode, 15 or more of these absence days
                ' force DVIG to 15, replacing the subtraction. DIASF 10 plus DIASP 5 makes 15, so
                ' DVIG becomes 15.
                If Mid(Periodo.Categoria, 1, 1) = "Q" And DiasNoDescontar >= 15 Then
                    Concepto("DVIG").Total = 15
                End If
            End If
            ' Negative results are raised to zero. This runs after the override, so every path
            ' ends non-negative.
            If Concepto("DVIG").Total < 0 Then
                Concepto("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Picks one case in priority order: DNOM captured, then DVIG captured, then PagoVigencia "SI",
    ''' otherwise the detailed calculation.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS CONTINUOS   ()(DNOM)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim DiasDescontar As Double = 0
        Dim DiasAusentismos As Double = 0
        Dim DiasAdicional As Double = 0
        Try
            Trabajador = mTRABAJADOR
            Concepto = mCONCEPTOS
            If Concepto("DNOM").Capturado Then
                Concepto("DNOM").Total = Concepto("DNOM").Cap1
                ' A captured DNOM also overwrites DVIG's total, so later readers of DVIG see the
                ' same figure.
                Concepto("DVIG").Total = Concepto("DNOM").Cap1
            ElseIf Concepto("DVIG").Capturado Then
                ' Copies DVIG's current total. That equals DVIG's Cap1 only if the DVIG function
                ' has already run.
                Concepto("DNOM").Total = Concepto("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then

                ' Worked days minus vacation, plus SEPD. DiasDescontar and DiasAusentismos are
                ' still 0 here, so the next line only adds SEPD. Example: 15 − 2 + 2.5 = 15.5.
                Concepto("DNOM").Total = Trabajador.DiasTrabajados - Concepto("DVAC").Total
                DiasAdicional = Concepto("DNOM").Total
                Concepto("DNOM").Total = DiasAdicional - (DiasDescontar + DiasAusentismos) + Concepto("SEPD").Total

            Else    'fin de pago_vigencia SI

                ' SEPD is read as it stands now. In this mode the SEPD function derives it from
                ' DNOM, so the figure seen here depends on which of the two ran first.
                DiasAdicional = Trabajador.DiasTrabajados + Concepto("SEPD").Total
                DiasDescontar = Concepto("DVAC").Total + Concepto("DIASC").Total
                DiasAusentismos = Concepto("DIASF").Total + Concepto("DINCAP").Total + Concepto("DIASM").Total + Concepto("DIAST").Total + Concepto("DIASO").Total + Concepto("DIASP").Total + Concepto("DIASR").Total + Concepto("DIASS").Total

                ' Vacation and paid-leave days are removed first; absences are removed further
                ' down through DAUS.
                Concepto("DNOM").Total = DiasAdicional - DiasDescontar

                ' This first clamp applies before absences are subtracted, so a shortfall here is
                ' not carried into the absence subtraction.
                If Concepto("DNOM").Total < 0 Then
                    Concepto("DNOM").Total = 0
                End If

                ' Each absence total is copied into its Cap1, so Cap1 reflects the computed figure
                ' for these eight codes.
                Concepto("DIASF").Cap1 = Concepto("DIASF").Total
                Concepto("DINCAP").Cap1 = Concepto("DINCAP").Total
                Concepto("DIASM").Cap1 = Concepto("DIASM").Total
                Concepto("DIAST").Cap1 = Concepto("DIAST").Total
                Concepto("DIASO").Cap1 = Concepto("DIASO").Total
                Concepto("DIASP").Cap1 = Concepto("DIASP").Total
                Concepto("DIASR").Cap1 = Concepto("DIASR").Total
                Concepto("DIASS").Cap1 = Concepto("DIASS").Total

                ' DAUS Cap1 and Total both end up as the sum of the same eight absence codes.
                Concepto("DAUS").Cap1 = Concepto("DINCAP").Cap1 + Concepto("DIASM").Cap1 + Concepto("DIAST").Cap1 + Concepto("DIASF").Cap1 + Concepto("DIASO").Cap1 + Concepto("DIASP").Cap1 + Concepto("DIASR").Cap1 + Concepto("DIASS").Cap1

                Concepto("DAUS").Total = Concepto("DINCAP").Total + Concepto("DIASM").Total + Concepto("DIAST").Total + Concepto("DIASF").Total + Concepto("DIASO").Total + Concepto("DIASP").Total + Concepto("DIASR").Total + Concepto("DIASS").Total
                Concepto("DAUS").Total = Concepto("DIASF").Total + Concepto("DINCAP").Total + Concepto("DIASM").Total + Concepto("DIAST").Total + Concepto("DIASO").Total + Concepto("DIASP").Total + Concepto("DIASR").Total + Concepto("DIASS").Total

                ' Example: 15 worked days plus SEPD 2.5 minus DVAC 2 gives 15.5, and DAUS 3 then
                ' leaves DNOM at 12.5.
                Concepto("DNOM").Total = Concepto("DNOM").Total - Concepto("DAUS").Total

            End If

            ' The final clamp covers every branch, including captured values and copies of DVIG.
            If Concepto("DNOM").Total < 0 Then
                Concepto("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The seventh-day total is one sixth of DNOM in "NO" mode and one sixth of DVIG otherwise, and
    ''' zero for seven-day periods. DNOM 12 gives SEPD 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SEPTIMO DIA      ()(SEPD)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Concepto As CLS_COLLECTION_CONCEPTOS

        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Concepto = mCONCEPTOS

            If Concepto("SEPD").Capturado Then
                Concepto("SEPD").Total = Concepto("SEPD").Cap1
            Else

                Dim mSEPD As Object
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Division in Visual Basic yields a Double, so SEPD keeps fractions. DNOM 13
                    ' gives about 2.1667.
                    mSEPD = Concepto("DNOM").Total / 6
                Else
                    mSEPD = Concepto("DVIG").Total / 6
                End If
                Concepto("SEPD").Cap1 = mSEPD
                Concepto("SEPD").Total = mSEPD

                ' When the period has 7 days, SEPD's Cap1 and Total are set to 0, whatever the
                ' ratio was.
                If Periodo.Dias = 7 Then
                    Concepto("SEPD").Cap1 = 0
                    Concepto("SEPD").Total = 0
                End If
            End If
            ' In "NO" mode DAUS is recomputed even when SEPD was captured, reflecting the absence
            ' totals at the moment this runs.
            If gPARAMS02.PagoVigencia = "NO" Then
                Concepto("DAUS").Total = Concepto("DIASF").Total + Concepto("DINCAP").Total + Concepto("DIASM").Total + Concepto("DIAST").Total + Concepto("DIASO").Total + Concepto("DIASP").Total + Concepto("DIASR").Total + Concepto("DIASS").Total

            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The seventh day for anticipated vacations is DVAA divided by six. DVAA 3 gives SEPVA 0.5.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR
            Concepto = mCONCEPTOS
            If Concepto("SEPVA").Capturado Then
                Concepto("SEPVA").Total = Concepto("SEPVA").Cap1
                Exit Function
            End If
            Concepto("SEPVA").Total = Concepto("DVAA").Total / 6
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the totals of perception ('P') concepts whose key appears in the
    ''' ConceptosPrevisionSocial list into concept 49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim Concepto_Percepcion As CLS_CONCEPTO
        Dim Clave As String
        Try
            Concepto = mCONCEPTOS
            For Each Concepto_Percepcion In mCONCEPTOS
                ' The key gets a trailing comma and the list gets a leading comma with its spaces
                ' removed, so only whole entries match. With list "01, 05, 10", key 05 is found as
                ' ",05," but key 0 is not found.
                Clave = Concepto_Percepcion.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & Clave) And Concepto_Percepcion.TipoConcepto.Trim = "P" Then
                    ' Adds onto the value that 49 already holds; it is not zeroed here first.
                    Concepto("49").Total += Concepto_Percepcion.Total
                End If
            Next
            ' EX49 always mirrors the accumulated 49 total.
            Concepto("EX49").Total = Concepto("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the exempt portion of every perception with a nonzero total, plus concept 49 whatever
    ''' its type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto_Percepcion As CLS_CONCEPTO
        Dim GpoExento As Double
        Try
            GpoExento = 0
            For Each Concepto_Percepcion In mCONCEPTOS
                If (Concepto_Percepcion.TipoConcepto.Trim = "P" And Concepto_Percepcion.Total <> 0) Or Concepto_Percepcion.Clave.Trim = "49" Then
                    GpoExento += Concepto_Percepcion.Exento
                End If
            Next

            ' EXEN is overwritten on each run rather than accumulated.
            mCONCEPTOS("EXEN").Total = GpoExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage. With factor 40 and EXEN 1000, EXDED is 400 and
    ''' EXNDE is 600.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS

            ' A factor of zero leaves EXDED and EXNDE unchanged.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mFactorSubsidio = gPARAMS02.FactorSubcidio / 100
                Dim mEXENTOd = Concepto("EXEN").Total * mFactorSubsidio
                Dim mEXENTONd = Concepto("EXEN").Total - mEXENTOd

                Concepto("EXDED").Total = mEXENTOd
                Concepto("EXNDE").Total = mEXENTONd
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Groups each concept's taxable amount by its Reglamento value into three buckets; concepts
    ''' with any other value are left out.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto_Percepcion As CLS_CONCEPTO
        Dim Gpo_Grav_P1, Gpo_Grav_P2, Gpo_Grav_P3 As Double
        Try

            Gpo_Grav_P1 = 0 : Gpo_Grav_P2 = 0 : Gpo_Grav_P3 = 0
            For Each Concepto_Percepcion In mCONCEPTOS
                Select Case Concepto_Percepcion.Reglamento
                    ' Reglamento 80 feeds PGR1, 86 feeds PGR2 and 79 feeds PGR3.
                    Case 80
                        Gpo_Grav_P1 += Concepto_Percepcion.Gravado

                    Case 86
                        Gpo_Grav_P2 += Concepto_Percepcion.Gravado

                    Case 79
                        Gpo_Grav_P3 += Concepto_Percepcion.Gravado

                End Select
            Next

            ' All three totals are overwritten, so re-running this gives the same sums.
            mCONCEPTOS("PGR1").Total = Gpo_Grav_P1
            mCONCEPTOS("PGR2").Total = Gpo_Grav_P2
            mCONCEPTOS("PGR3").Total = Gpo_Grav_P3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


End Class
