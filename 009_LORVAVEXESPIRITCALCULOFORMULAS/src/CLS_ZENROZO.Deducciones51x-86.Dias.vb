' Fills payroll concept totals for one worker and period inside a partial class that implements
' I_FORMULARIO. Every method takes the worker, the period and the concepts collection, reads and
' writes concept entries by key, and returns no value. A concept marked Capturado keeps its
' manually entered Cap1 as its Total. Two methods derive deductions 51B and 51C by comparing the
' ISPT that CLS_IMPUESTOS gives for a monthly salary with and without extra income. The absence
' methods count rows in shared global tables by worker key and date window, and c_DAUS adds five
' of those counts, so it has to run after them.
Imports SelteRo.LORVAVEX.ESPIRIT
Imports SelteRo.LORVAVEX.CALCULO.GENERALES
Imports SelteRo.LORVAVEX.CALCULO.LEYES_CALCULO_ISR_HONORARIOS
Imports System.Data.OleDb
Imports System.Data
Imports LORVAVEX.ESPIRIT
Imports System.Math

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

#Region "Capturados"


    ''' <summary>
    ''' When concept 84 is marked Capturado, its entered amount Cap1 becomes its Total; otherwise
    ''' the concept is left as it came in. A missing key or other exception is shown in a message
    ''' box and not rethrown, so the caller carries on.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 84, applied to concept 85: only a captured value is copied to Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 84, applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Reglamento 86 PTU"

    ''' <summary>
    ''' Computes deduction 51B from concepts 08A, 31 and 31A, each used only when its Reglamento
    ''' equals 86. For each one, the amount is spread with (amount / 365) * 30.4 and added to a
    ''' salary of 30 daily wages. The rise in ISPT over the plain-salary ISPT, divided by the spread
    ''' amount, gives a rate that is applied back to the full amount, and the three results are
    ''' summed.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Holds the ISPT for the salary alone; it is calculated once and serves as the baseline
        ' for all three concepts.
        Dim lISR1ERR86 As New CLS_IMPUESTOS
        ' Reused for each salary-plus-amount calculation; its ISPT is read right after each call
        ' and before the next one, so each difference uses the call just made.
        Dim lISR2DOR86 As New CLS_IMPUESTOS
        Dim lISR3ERR86 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DIASQ As Integer
                DIASQ = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim SUELDORQ As Double
                ' The base always uses 30 days, whatever the month length; a daily wage of 500
                ' gives 15000.
                SUELDORQ = mTRABAJADOR.SueldoDiario * 30

                'rev 05
                Dim total86ptu As Double

                Dim TOTAL86PTUESP As Double
                Dim ISR86PTUESP As Double

                Dim ISR86PTUART102 As Double

                Dim SUELDOCONEXC As Double

                Dim ESP As Double
                Dim ESPART102 As Double
                ESP = 0
                ESPART102 = 0

                'ISR x 51B Mensual
                lISR1ERR86.CalculoReglamento113SinSubsEmp_(SUELDORQ)
                ' The baseline ISPT has already been computed, but a captured 51B skips everything
                ' else and keeps Cap1 as Total.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                    Exit Function
                End If

                'ISR x 51B
                'PTU
                If .Item("08A").Reglamento = 86 Then
                    'calculo nuevo rev 05
                    total86ptu = .Item("08A").Total
                    ' Example: an 08A total of 36500 gives 36500 / 365 * 30.4 = 3040, so ISPT is
                    ' recalculated for 15000 + 3040 = 18040.
                    TOTAL86PTUESP = (total86ptu / 365) * 30.4

                    'ISR x 51B Mensual con Exc
                    SUELDOCONEXC = SUELDORQ + TOTAL86PTUESP
                    lISR2DOR86.CalculoReglamento113SinSubsEmp_(SUELDOCONEXC)
                    'ESP
                    ISR86PTUESP = lISR2DOR86.ISPT - lISR1ERR86.ISPT
                    ' A zero spread amount would divide by zero, so that case contributes 0.
                    If TOTAL86PTUESP <> 0 Then
                        ' If ISPT goes from 1500 to 2108, the rise of 608 over 3040 gives a rate
                        ' of 0.2, and the next line applies it to the full 36500 for 7300.
                        ISR86PTUART102 = ISR86PTUESP / TOTAL86PTUESP
                        ESPART102 = total86ptu * ISR86PTUART102
                    Else
                        ESPART102 = 0
                    End If
                Else
                    ' An 08A not under Reglamento 86 adds nothing; ESPART102 is kept apart from
                    ' ESP and only joined to it at the end.
                    ESPART102 = 0
                End If

                'ESP
                If .Item("31").Reglamento = 86 Then
                    ' Only the part of concept 31 above the EX31 total is used; 10000 with 4000 in
                    ' EX31 leaves 6000, spread to about 499.73.
                    total86ptu = (.Item("31").Total - .Item("EX31").Total)
                    TOTAL86PTUESP = (total86ptu / 365) * 30.4

                    SUELDOCONEXC = SUELDORQ + TOTAL86PTUESP
                    lISR2DOR86.CalculoReglamento113SinSubsEmp_(SUELDOCONEXC)

                    ' Each concept is measured against the same salary-only baseline, not against
                    ' the salary plus an earlier concept, so the three rates do not depend on each
                    ' other.
                    ISR86PTUESP = lISR2DOR86.ISPT - lISR1ERR86.ISPT
                    If TOTAL86PTUESP <> 0 Then
                        ISR86PTUART102 = ISR86PTUESP / TOTAL86PTUESP
                        ESP += total86ptu * ISR86PTUART102
                    Else
                        ESP += 0
                    End If
                Else
                    ESP += 0
                End If

                If .Item("31A").Reglamento = 86 Then
                    ' Concept 31A is used whole, with no exempt part subtracted.
                    total86ptu = .Item("31A").Total
                    TOTAL86PTUESP = (total86ptu / 365) * 30.4

                    SUELDOCONEXC = SUELDORQ + TOTAL86PTUESP
                    lISR2DOR86.CalculoReglamento113SinSubsEmp_(SUELDOCONEXC)

                    ISR86PTUESP = lISR2DOR86.ISPT - lISR1ERR86.ISPT

                    If TOTAL86PTUESP <> 0 Then
                        ISR86PTUART102 = ISR86PTUESP / TOTAL86PTUESP
                        ESP += total86ptu * ISR86PTUART102
                    Else
                        ESP += 0
                    End If
                Else
                    ESP += 0
                End If

                ' When none of the three concepts has Reglamento 86, both parts stay 0 and 51B is
                ' 0.
                .Item("51B").Total = ESP + ESPART102
                ' A negative sum, for instance from a negative concept total, is floored at 0.
                If .Item("51B").Total < 0 Then
                    .Item("51B").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "REGLAMENTO 79"

    ''' <summary>
    ''' Computes deduction 51C as concept PGR3 times the effective tax rate of a full month's
    ''' salary, with the month length taken from the period's start date. PGR3's Total has to be set
    ''' before this runs, since only its current value is read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim FACTOR As Double = 0

        Dim lISR As New CLS_IMPUESTOS
        Try
            ' A captured 51C keeps Cap1, and no rate is computed.
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    .Total = .Cap1
                    Exit Function
                End If

                Dim TOTALDIAS As Integer
                ' Unlike 51B, the salary uses the real number of days in the month: a 31-day month
                ' at 500 gives 15500, and a 28-day month gives 14000.
                TOTALDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim TOTALSUELDO As Double
                TOTALSUELDO = mTRABAJADOR.SueldoDiario * TOTALDIAS

                ' This calls CalculoReglamento113_, not the SinSubsEmp variant used for 51B.
                lISR.CalculoReglamento113_(TOTALSUELDO)
                ' If ISPT for 15500 is 1550, FACTOR is 0.1 and 51C is PGR3 * 0.1. A zero daily
                ' salary makes the divisor zero, so FACTOR stays 0 and 51C is stored as 0.
                If TOTALSUELDO <> 0 Then
                    FACTOR = lISR.ISPT / TOTALSUELDO
                End If

                Dim total As Double
                total = mCONCEPTOS.Item("PGR3").Total * FACTOR

                ' Total is overwritten on every uncaptured run, so an earlier value does not carry
                ' over.
                .Total = total
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Funciones Ausentismos"

    ''' <summary>
    ''' Aguinaldo days are only ever taken from a captured entry; without capture, DAGU keeps
    ''' whatever Total it already had.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DAGU, for DPTU: only a captured Cap1 is copied to Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence rows (tipo F) for the worker in gdtFALTAS within the chosen date
    ''' window and stores the count as both Cap1 and Total of DIASF. The other counters in this
    ''' region follow the same steps and differ only in table, tipo filter and which cut-type
    ''' setting picks the window.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE FALTAS INJUSTIFICADOS (dias para descanso)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                ' A captured value wins, and the table is not queried.
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                    Exit Function
                End If
                ' When PagoVigencia is anything other than NO, nothing is counted and DIASF keeps
                ' its earlier Cap1 and Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    ' A TipoCorteAusentismo of A uses the period's cut dates; any other value uses
                    ' the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window moves the start forward, so earlier
                    ' rows are not counted. For a window of days 1 to 15 with a movement on day
                    ' 10, only days 10 to 15 count. A movement outside the window leaves the
                    ' window unchanged.
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionREC As String
                    ' Both ends of the range are inclusive, and the dates go into the filter as
                    ' dd/MM/yyyy text. The worker key is trimmed so that padded keys still match.
                    condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='F')"

                    ' The number of matching rows is taken as the number of days, so each row
                    ' counts as one; three F rows in range give 3.
                    dias = gdtFALTAS.Select(condicionREC).Length
                    ' Cap1 is overwritten too, because c_DAUS sums Cap1 as well as Total.
                    .Item("DIASF").Cap1 = dias
                    .Item("DIASF").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows (tipo PP) in gdtAUSENTISMOSc into DPXP. Unlike the other
    ''' counters here, it does not check PagoVigencia, so it counts whenever DPXP is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE PERMISO PATERNIDAD
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                    Exit Function
                End If

                Dim fi As DateTime
                Dim ff As DateTime
                ' Uses the absence cut type, not the incapacity one.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fi = mPERIODO.FechaCorteInicial
                    ff = mPERIODO.FechaCorteFinal
                Else
                    fi = mPERIODO.FechaInicial
                    ff = mPERIODO.FechaFinal
                End If
                If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                    fi = mTRABAJADOR.FechaUltimoMov
                End If

                Dim condicionREC As String
                condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='PP')"

                ' This is the only counter in the file that reads gdtAUSENTISMOSc, and DPXP is not
                ' part of the DAUS sum.
                dias = gdtAUSENTISMOSc.Select(condicionREC).Length
                .Item("DPXP").Cap1 = dias
                .Item("DPXP").Total = dias
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    ' The window is picked by TipoCorteIncapacidades, so incapacities can use a
                    ' different window from the absences counted in gdtFALTAS.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionINCAP As String
                    ' This table is filtered on CLAVE_TRABAJADOR and FECHA rather than on the
                    ' cve146 and fha194 columns used for gdtFALTAS.
                    condicionINCAP = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                    dias = gdtINCAPACIDADES.Select(condicionINCAP).Length
                    .Item("DINCAP").Cap1 = dias
                    .Item("DINCAP").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as DINCAP with clasificacion M, stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionINCAP As String
                    condicionINCAP = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                    dias = gdtINCAPACIDADES.Select(condicionINCAP).Length
                    .Item("DIASM").Cap1 = dias
                    .Item("DIASM").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as DINCAP with clasificacion T, stored in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionINCAP As String
                    condicionINCAP = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                    dias = gdtINCAPACIDADES.Select(condicionINCAP).Length
                    .Item("DIAST").Cap1 = dias
                    .Item("DIAST").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo O rows of gdtFALTAS into DIASO, using the absence window.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE PERMISOS SOLIDARIOS
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASO").Capturado = True Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionREC As String
                    condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='O')"

                    dias = gdtFALTAS.Select(condicionREC).Length
                    .Item("DIASO").Cap1 = dias
                    .Item("DIASO").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo P rows of gdtFALTAS into DIASP, with the same window and start-date adjustment
    ''' as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASP").Capturado = True Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If
                    Dim condicionREC As String
                    condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='P')"
                    dias = gdtFALTAS.Select(condicionREC).Length
                    .Item("DIASP").Cap1 = dias
                    .Item("DIASP").Total = dias

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo R rows of gdtFALTAS into DIASR; each row counts as one, exactly as in the day
    ''' counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASR").Capturado = True Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If
                    Dim condicionREC As String
                    condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='R')"
                    dias = gdtFALTAS.Select(condicionREC).Length
                    .Item("DIASR").Cap1 = dias
                    .Item("DIASR").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo S rows of gdtFALTAS into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim dias As Integer = 0
            With mCONCEPTOS
                If .Item("DIASS").Capturado = True Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                    Exit Function
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If

                    Dim condicionREC As String
                    condicionREC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='S')"

                    dias = gdtFALTAS.Select(condicionREC).Length
                    .Item("DIASS").Cap1 = dias
                    .Item("DIASS").Total = dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, so those five must be computed first;
    ''' paternity and incapacity days are not included. There is no capture check, so DAUS is
    ''' recalculated whenever PagoVigencia is NO.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE AUSENTISMOS
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            With mCONCEPTOS
                ' With any other PagoVigencia value, DAUS is left untouched, as are the five
                ' counters it adds.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fi As DateTime
                    Dim ff As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = mPERIODO.FechaCorteInicial
                        ff = mPERIODO.FechaCorteFinal
                    Else
                        fi = mPERIODO.FechaInicial
                        ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                        fi = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Cap1 and Total are summed separately; with 2 unjustified absences and 1 late
                    ' arrival, both come to 3. Once those counters have run, each one has Total
                    ' equal to Cap1, so the two sums match.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function
#End Region
End Class
