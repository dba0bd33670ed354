' Payroll day counts and amounts for one worker in one period, all read and written as Total and
' Cap1 of concepts in the collection, looked up by concept code. The absence counters count rows
' in the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtVACACIONES for the worker, a date window
' and a type letter. The window comes from gPARAMS02 and starts no earlier than the worker's
' FechaUltimoMov. A concept marked Capturado keeps its captured Cap1 instead of a computed value.
' DVIG, DNOM, SEPD, DAUS and EX49 are built from the Totals of the other concepts, so their
' results depend on which methods have already run. Any exception is shown in a MessageBox and
' swallowed, so the concepts keep whatever values were written before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts unpaid-permission days (type 'P' in gdtFALTAS) into DIASP. It has no return type and
    ''' never sets a result, so callers get Nothing and the work happens only through the
    ''' collection. If PagoVigencia is not "NO" and DIASP is not captured, nothing is written and
    ''' DIASP keeps its previous values.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            ' A captured value wins: Cap1 becomes Total and no rows are counted.
            If mC("DIASP").Capturado Then
                mC("DIASP").Total = mC("DIASP").Cap1
                Exit Function
            End If

            ' Absences are only counted when pay is by days worked ("NO"). Under pay by validity
            ' ("SI") the day totals come from DiasTrabajados instead.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime
                ' "A" takes the period's cut-off dates; any other value, including an empty one,
                ' takes the period's own start and end.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If

                'Verificando la fecha de ingreso
                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    ' The start is moved only when the last movement date falls inside the window,
                    ' so earlier rows are not counted for a worker who entered mid-period.
                    ' Example: window 01–15, FechaUltimoMov on the 10th, rows counted from the
                    ' 10th to the 15th. A date outside the window leaves the window unchanged.
                    mFECHA1 = mT.FechaUltimoMov
                End If

                'Selecionando todas las faltas
                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='P')"
                ' Single quotes in the worker key are doubled so the key stays inside the filter
                ' literal. Both date bounds are inclusive, and every matching row counts as one
                ' day.
                mDEFINITIVO = gdtFALTAS.Select(mLINQ).Length


                ' Only payroll type "1" is limited: 8 matching rows become 6, while any other type
                ' keeps all 8.
                If mT.ClaveTipoNomina.Trim = "1" And mDEFINITIVO > 6 Then
                    mDEFINITIVO = 6
                End If

                ' Cap1 and Total are both set, so later sums that read Cap1 (DAUS) see the
                ' computed count.
                mC("DIASP").Cap1 = mDEFINITIVO
                mC("DIASP").Total = mDEFINITIVO
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as DIASP, counting type 'R' rows of gdtFALTAS into DIASR, including the limit of
    ''' 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DIASR").Capturado Then
                mC("DIASR").Total = mC("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If


                ' Only the type letter 'R' differs from the DIASP filter; the date bounds are
                ' inclusive as there.
                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='R')"
                mDEFINITIVO = gdtFALTAS.Select(mLINQ).Length

                If mT.ClaveTipoNomina.Trim = "1" And mDEFINITIVO > 6 Then
                    mDEFINITIVO = 6
                End If

                mC("DIASR").Cap1 = mDEFINITIVO
                mC("DIASR").Total = mDEFINITIVO

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as DIASP, counting type 'S' rows of gdtFALTAS into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DIASS").Capturado Then
                mC("DIASS").Total = mC("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If

                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If


                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='S')"
                mDEFINITIVO = gdtFALTAS.Select(mLINQ).Length

                If mT.ClaveTipoNomina.Trim = "1" And mDEFINITIVO > 6 Then
                    mDEFINITIVO = 6
                End If

                mC("DIASS").Cap1 = mDEFINITIVO
                mC("DIASS").Total = mDEFINITIVO

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DAUS from DIASF, DIASO, DIASP, DIASR and DIASS when pay is by days worked. There is
    ''' no capture check, so a previous DAUS is overwritten. DIASF and DIASO are not filled here, so
    ''' their current values are used as they stand.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO


            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If

                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. For DIASP, DIASR and DIASS the two match
                ' after their own methods run, whether captured or counted; for DIASF and DIASO
                ' they may differ.
                mC("DAUS").Cap1 = mC("DIASF").Cap1 + mC("DIASO").Cap1 + mC("DIASP").Cap1 + mC("DIASR").Cap1 + mC("DIASS").Cap1
                mC("DAUS").Total = mC("DIASF").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    'DIASC1
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paid-permission days (type 'C' in gdtAUSENTISMOSc) into DIASC. It uses the same
        ' window rules as DIASP but has no limit of 6.
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DIASC").Capturado Then
                mC("DIASC").Total = mC("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If

                'Verificando la fecha de ingreso
                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If

                'Selecionando todas las faltas
                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' This reads gdtAUSENTISMOSc, not gdtFALTAS, although the column names in the
                ' filter are the same.
                mDEFINITIVO = gdtAUSENTISMOSc.Select(mLINQ).Length

                ' Only Total is written; Cap1 keeps its earlier value.
                mC("DIASC").Total = mDEFINITIVO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days (type 'D' in gdtAUSENTISMOSc) into DDESC, with the same window rules and no
    ''' limit.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DDESC").Capturado Then
                mC("DDESC").Total = mC("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If


                'Verificando la fecha de ingreso
                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If

                'Selecionando todas las faltas
                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='D')"
                mDEFINITIVO = gdtAUSENTISMOSc.Select(mLINQ).Length

                mC("DDESC").Total = mDEFINITIVO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX, with the same window rules and no limit.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DIASX").Capturado Then
                mC("DIASX").Total = mC("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mLINQ As String
                Dim mFECHA1 As DateTime
                Dim mFECHA2 As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA1 = mP.FechaCorteInicial
                    mFECHA2 = mP.FechaCorteFinal
                Else
                    mFECHA1 = mP.FechaInicial
                    mFECHA2 = mP.FechaFinal
                End If

                'Verificando la fecha de ingreso
                If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                    mFECHA1 = mT.FechaUltimoMov
                End If

                'Selecionando todas las faltas
                mLINQ = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='X')"
                mDEFINITIVO = gdtAUSENTISMOSc.Select(mLINQ).Length

                mC("DIASX").Total = mDEFINITIVO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days in gdtVACACIONES into DVAC. Unlike the other counters it runs under
    ''' both PagoVigencia settings. Its window follows TipoCorteVacaciones, not TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDEFINITIVO As Integer = 0

            If mC("DVAC").Capturado Then
                mC("DVAC").Total = mC("DVAC").Cap1
                Exit Function
            End If

            Dim mLINQ As String
            Dim mFECHA1 As DateTime
            Dim mFECHA2 As DateTime

            'Para no tomar las vacaciones del siguente periodo de pago
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFECHA1 = mP.FechaCorteInicial
                mFECHA2 = mP.FechaCorteFinal
            Else
                mFECHA1 = mP.FechaInicial
                mFECHA2 = mP.FechaFinal
            End If

            'problema si no esta activo entonces no le calcula las vacaciones. 
            If mT.FechaUltimoMov >= mFECHA1 And mT.FechaUltimoMov <= mFECHA2 Then
                mFECHA1 = mT.FechaUltimoMov
            End If

            'Selecionando todas las faltas
            mLINQ = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA, CLAVE_AUSENTISMO).
            ' Each 'V' row in the inclusive range counts as one day.
            mDEFINITIVO = gdtVACACIONES.Select(mLINQ).Length

            ' Only Total is written; the row count is not limited.
            mC("DVAC").Total = mDEFINITIVO

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the payable days DNOM. The order of checks decides the source: a captured DNOM is
    ''' copied into both DNOM and DVIG; otherwise a captured DVIG copies DVIG.Total into DNOM.
    ''' Failing both, DNOM is computed by pay by validity or by days worked. The computed branches
    ''' read SEPD.Total, while c_SEPD_SeptimoDia reads DNOM, so the result depends on which of the
    ''' two ran first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim mVacaciones As Double = 0
        Dim mInasistencias As Double = 0 ' + mFaltas + mIncapacidad + Mateimdad + Suspendidos
        Dim mTotalDiasLaborados As Double = 0
        Dim mDiasLaborar As Double = 0

        'Hay que validar unicamente para el pago extraordinari, que a partir de Tantas son vacaciones
        'puedes cobrar las descontadas

        Try
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            If mC("DNOM").Capturado Then
                mC("DNOM").Total = mC("DNOM").Cap1
                mC("DVIG").Total = mC("DNOM").Cap1

            ElseIf mC("DVIG").Capturado Then
                mC("DNOM").Total = mC("DVIG").Total

                'si primero es pago por vigencia no hay perriodo de penalización
                'si es por dias laborados hay periodos de penalización

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' In this branch mVacaciones and mInasistencias are still 0, so the result is
                ' DiasTrabajados − DVAC + SEPD. Example: 15 worked days, 2 vacation days and SEPD
                ' 0 give 13.
                mC("DNOM").Total = mT.DiasTrabajados - mC("DVAC").Total 'OJO Hay prestamos donde por dias Trabajados
                mDiasLaborar = mC("DNOM").Total
                mC("DNOM").Total = mDiasLaborar - (mVacaciones + mInasistencias) + mC("SEPD").Total
            Else
                'el sueldo se paga por dias laborados entonces hay que cuanetesas verificado este concepto 
                mTotalDiasLaborados = mT.DiasTrabajados + mC("SEPD").Total 'las descasos no se bloquean
                ' Both vacations and paid permissions count as non-worked days here.
                mVacaciones = mC("DVAC").Total + mC("DIASC").Total
                ' mInasistencias is filled but not used afterwards; absences are taken off later
                ' through DAUS.
                mInasistencias = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
                mC("DNOM").Total = mTotalDiasLaborados - mVacaciones


                'Quitamos a los dias pagados los dias de permisos con o sin goce
                'como tambien inasitencias e incapacidades
                If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0

                'Ausentismos
                mC("DIASF").Cap1 = mC("DIASF").Total
                mC("DINCAP").Cap1 = mC("DINCAP").Total
                mC("DIASM").Cap1 = mC("DIASM").Total
                mC("DIAST").Cap1 = mC("DIAST").Total
                mC("DIASO").Cap1 = mC("DIASO").Total
                mC("DIASP").Cap1 = mC("DIASP").Total
                mC("DIASR").Cap1 = mC("DIASR").Total
                mC("DIASS").Cap1 = mC("DIASS").Total

                ' After the copies above, Cap1 and Total hold the same eight values, so DAUS.Cap1
                ' equals DAUS.Total. c_DAUS_DiasAusentismos later takes this Cap1 because it is
                ' nonzero.
                mC("DAUS").Cap1 = mC("DINCAP").Cap1 + mC("DIASM").Cap1 + mC("DIAST").Cap1 + mC("DIASF").Cap1 _
                        + mC("DIASO").Cap1 + mC("DIASP").Cap1 + mC("DIASR").Cap1 + mC("DIASS").Cap1

                mC("DAUS").Total = mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASF").Total _
                                    + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total


                mC("DAUS").Total = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
                ' Example: DiasTrabajados 15 and SEPD 2.5 give 17.5. Subtracting DVAC 2 and DIASC
                ' 1 leaves 14.5. With DIASF 1 and DIASP 1, DAUS is 2, so DNOM is 12.5.
                mC("DNOM").Total = mC("DNOM").Total - mC("DAUS").Total

            End If

            ' This lower bound applies to every branch, including a captured negative value, which
            ' becomes 0 in DNOM.Total.
            If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0

        Catch ex As Exception
            ' The message names the worker key so that a failure can be traced to one employee.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the listed social-welfare perceptions into concept 49 and sets the exempt part EX49. It
    ''' reads DNOM and DPEND, so they need to be final before it runs.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double sum to an Integer rounds to the nearest whole number, with
            ' halves going to the even one. Example: DNOM 12.5 and DPEND 0 give 12.
            Dim mDIAS As Integer = mC("DNOM").Total + mC("DPEND").Total

            ' The daily base is the UMA when concept 49 has AplicaUma "SI", otherwise the minimum
            ' wage. The product is truncated toward zero. Example: 100.75 × 13 = 1309.75 gives
            ' 1309.
            Dim mMONTO As Double = Fix(CDec(CDbl(IIf(mC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDIAS))

            ' Totals are added onto whatever 49.Total already holds; nothing resets it here first.
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Each key in the list must be followed by a comma, the last one included,
                ' e.g. "P01,P02,". Matching is by whole key, so key "1," does not match inside
                ' "11,".
                Dim key As String = "," & Concepto.Clave.Trim & ","
                ' Spaces are stripped from the list and a leading comma is added so the first key
                ' also matches. InStr returns a position, and And with the Boolean works bitwise:
                ' a position of 4 And True (−1) gives 4, which is nonzero, so the concept is
                ' added; And False gives 0, so it is skipped. Only type "P" concepts count.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), key) And Concepto.TipoConcepto.Trim = ("P") Then
                    mC("49").Total += Concepto.Total
                End If
            Next

            ' EX49 is 49.Total, limited to the daily amount times the paid days.
            mC("EX49").Total = IIf(mC("49").Total > mMONTO, mMONTO, mC("49").Total)


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC from the capture or from the worker's DiasVacaciones. The extra collection
    ''' parameters are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("DVAC").Capturado Then
                ' Cap1 is used as the condition, so a captured 0 leaves DVAC.Total as it was
                ' rather than writing 0.
                If mC("DVAC").Cap1 Then mC("DVAC").Total = mC("DVAC").Cap1
            Else
                Dim mH As Integer = mT.DiasVacaciones
                ' A zero or negative DiasVacaciones also leaves DVAC.Total unchanged.
                If mH > 0 Then mC("DVAC").Total = mH
            End If



        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the days worked, as DiasTrabajados minus vacation, paid-permission and DPXP days.
    ''' Absences are not subtracted here. They are only summed to check the fortnightly case below.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Dim mP As CLS_PERIODO
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim mVacaciones As Double = 0
        Dim mInasistencias As Double = 0
        Try
            mT = mTRABAJADOR
            mP = mPERIODO
            mC = mCONCEPTOS

            If mC("DVIG").Capturado Then
                mC("DVIG").Total = mC("DVIG").Cap1
                Exit Function
            End If

            mVacaciones = mC("DVAC").Total + mC("DIASC").Total + mC("DPXP").Total
            mInasistencias = mC("DIASF").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
            ' Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 give 12.
            mC("DVIG").Total = mT.DiasTrabajados - mVacaciones 'El concepto SEPD aún no se puede calcular porque depende de DVIG y las inasistencias 

            'VALIDACION TARDE YA QUE LAS INASISTENCIAS NO ESTAN SET EN 0 
            'En las quincenales no se pueden exceder mas de 15 dias en este punto ya que las inasistencias
            'aún no se definen.
            'Hay que validar si hay vacaciones en el caso de los trabajadores semanales

            'Validar tambien que no sea pago vigente para ver si aplica este punto
            'este campo Forzar Sueldo por Dias Trabajados debe de contemplar tanto si falte tanto si llego tarde o unequis por ejemplo
            'Habia unos tipos de ausentismo que se les pagaba completo a pesar de que no falten

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Only a period whose Categoria starts with "Q" is checked. When its absence sum
                ' exceeds DiasTrabajados (for example 16 against 15), DVIG is reset to 15 and the
                ' vacation subtraction above is dropped.
                If Mid(mP.Categoria, 1, 1) = "Q" And mInasistencias > mT.DiasTrabajados Then
                    mC("DVIG").Total = mT.DiasTrabajados
                End If
            End If

            ' The lower bound of 0 covers vacations that exceed the days worked.
            If mC("DVIG").Total < 0 Then mC("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day share SEPD as one day per six. Cap1 comes from DNOM and Total from
    ''' DVIG: a DVIG of 12 gives a Total of 2. It also overwrites DAUS.Total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSEPD

            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPD = mC("DNOM").Total / 6
            Else
                mSEPD = mC("DVIG").Total / 6
            End If


            mC("SEPD").Cap1 = mC("DNOM").Total / 6
            mC("SEPD").Total = mC("DVIG").Total / 6

            ' A 7-day period gets no SEPD, either in Cap1 or in Total.
            If mP.Dias = 7 Then
                mC("SEPD").Cap1 = 0
                mC("SEPD").Total = 0
            End If

            ' Under pay by days worked, DAUS becomes the sum of the eight absence Totals, as in
            ' c_DNOM_DiasDeNomina. Under pay by validity it is set to 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mC("DAUS").Total = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
            Else
                mC("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from Cap1 whenever Cap1 is nonzero or captured, so a Cap1 already written by
    ''' c_DNOM_DiasDeNomina or c_DAUS_DiasDeAusentismos takes priority. Only a zero, uncaptured Cap1
    ''' falls back to the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Ya esa por debajo no hay que volver a restar los dias de ausentismo si es que los hay

            'Tampoco hay que volver a determinar cuantos dias de ausentismos
            If mC("DAUS").Cap1 <> 0 Or mC("DAUS").Capturado Then
                mC("DAUS").Total = mC("DAUS").Cap1
            Else
                mC("DAUS").Total = mT.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


End Class
