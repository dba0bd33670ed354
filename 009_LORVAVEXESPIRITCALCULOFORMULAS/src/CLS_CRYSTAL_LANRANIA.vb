' Computes payroll concepts for one worker in one period. Each function reads the worker, the
' period and the concept collection, and writes Cap1, Total, Exento and Gravado on entries keyed
' by concept codes. A captured value (Capturado, with Cap1 as days, Cap2 as an amount, Cap3 as
' hours) takes priority. Otherwise the days come from counter concepts such as DVIG, SEPD or
' DIASF, which must already hold their values. Some functions add to the PGR1 accumulator or to
' DNOM, so the order of calls matters. Errors are only shown in a message box, which can leave a
' concept half updated.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.Data

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO
    Private OPERACION As String
#Region "FORMULAS DE SUELDO_NOMINA"
    ''' <summary>
    ''' Computes concept 01 (salary) and adds it to PGR1. The modo argument only matters in the
    ''' uncaptured branch, where "N" allows the vigency calculation. Example: SueldoDiario 300 with
    ''' 7 captured days gives Cap1 7, DNOM 7 and Total 2100.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            Dim TB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            ' For captured input, Cap1 (days) wins over Cap2 (amount), and Total is 0 when both
            ' are zero.
            If CON("01").Capturado Then
                If CON("01").Cap1 <> 0 Then '---si es dia normal
                    ' DNOM is overwritten here, while p_02_SeptimoDia adds to it with +=. If p_02
                    ' runs before this line, its captured days are lost, so this function has to
                    ' run first.
                    CON("DNOM").Total = CON("01").Cap1
                    CON("01").Total = TB.SueldoDiario * CON("01").Cap1
                ElseIf CON("01").Cap2 <> 0 Then '---si es importe....
                    CON("01").Total = CON("01").Cap2
                Else
                    CON("01").Total = 0
                End If
            ElseIf CON("DVIG").Capturado Then
                ' When DVIG is captured, its Total is taken as the day count and priced at the
                ' plain daily wage.
                CON("01").Cap1 = CON("DVIG").Total
                CON("01").Total = TB.SueldoDiario * CON("01").Cap1
            Else
                ' Cap1 is filled from DVIG even in this branch, so the fallback on the other path
                ' still has a day count to multiply.
                CON("01").Cap1 = CON("DVIG").Total
                ' The kardex is loaded on the same worker object before the vigency check and
                ' calculation that follow are called on it.
                TB.LoadKardexBasico()
                ' And does not short-circuit in VB, so the validation call runs even when modo is
                ' not "N". Both conditions must hold to use the vigency amount.
                If TB.GetValidaSueldosVigenciaMovimiento(TB.ClaveCompania.Trim(), P.TipoNomina.ToString.Trim()) And modo = "N" Then
                    TB.MovimientoEnPeriodoActualVigenciasSueldoDiario(TB, P.TipoNomina.ToString.Trim())
                    ' The total is taken as-is from vig_sueldo_diario after the call, and is not
                    ' multiplied by Cap1.
                    CON("01").Total = TB.vig_sueldo_diario
                Else
                    CON("01").Total = TB.SueldoDiario * CON("01").Cap1
                End If
            End If
            ' Exento is always 0 in these formulas, so Gravado always equals Total.
            CON("01").Exento = 0
            CON("01").Gravado = CON("01").Total - CON("01").Exento
            ' PGR1 is accumulated with += and nothing here resets it, so calling this twice for
            ' the same worker counts the salary twice.
            CON("PGR1").Total += CON("01").Total
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes fees: a captured Cap1 is the amount, otherwise the full SueldoMensual is paid
    ''' whatever the period length. The total is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TB As CLS_TRABAJADORc = mTRABAJADOR
            If CON("01A").Capturado Then
                CON("01A").Total = CON("01A").Cap1
            Else
                CON("01A").Total = TB.SueldoMensual
            End If
            ' Total is final before this point, so adding to PGR1 before setting Exento and
            ' Gravado does not change the result.
            CON("PGR1").Total += CON("01A").Total
            CON("01A").Exento = 0
            CON("01A").Gravado = CON("01A").Total - CON("01A").Exento
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' When not captured, Total keeps whatever value the collection already held, and that
            ' value is still added to PGR1.
            If CON("01B").Capturado Then
                CON("01B").Total = CON("01B").Cap1
            End If
            CON("PGR1").Total += CON("01B").Total
            CON("01B").Exento = 0
            CON("01B").Gravado = CON("01B").Total - CON("01B").Exento
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day concept 02. Captured days are priced at SueldoDiario, while Cap2 or
    ''' Cap3 are used directly as the amount. Unlike concept 01, this total is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02")
            If V.Capturado Then
                If V.Cap1 <> 0 Then 'si es dias 
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario
                    ' Captured days add to DNOM, whose value p_01 sets, and also become the SEPD
                    ' total. Example: 1 day at 300 gives Total 300 and adds 1 to DNOM.
                    mCONCEPTOS("DNOM").Total += V.Cap1
                    mCONCEPTOS("SEPD").Total = V.Cap1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then  'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                ' The PagoVigencia parameter chooses the day source. With "NO" the count is read
                ' from SEPD's Cap1, otherwise from SEPD's Total. Example: SEPD Total 1 and
                ' SueldoDiario 250 give Cap1 1 and Total 250.
                If gPARAMS02.PagoVigencia = "NO" Then
                    V.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    V.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes unjustified absences (02A) as a negative amount. The day count is kept positive in
    ''' DIASF, and the total is negated. Example: 2 days at 300 gives DIASF 2 and Total -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02A")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASF").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    ' Captured amounts (Cap2) and hours (Cap3) are stored as entered, without the
                    ' sign change applied to days, so the captured figure must already carry the
                    ' sign it needs.
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else ' NO es lectura de archivo...
                ' Without capture, the day count comes from DIASF, which must already be filled
                ' before this runs.
                V.Cap1 = mCONCEPTOS("DIASF").Total

                If mCONCEPTOS("DIASF").Total >= 15 Then
                    V.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    V.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the general-illness incapacity (02B) as a negative amount, using DINCAP as the day
    ''' counter. Captured days write DINCAP; otherwise DINCAP is read. Example: 3 days at 200 gives
    ''' -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02B")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DINCAP").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else ' NO es lectura de archivo...
                ' Cap1 mirrors the DINCAP days so the concept shows the count it was priced with.
                V.Cap1 = mCONCEPTOS("DINCAP").Total
                V.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the maternity incapacity (02C) with the same negative-days pattern, using DIASM as
    ''' the day counter. Captured amounts and hours keep their entered sign.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02C")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASM").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                ' DIASM must be filled before this call, or Cap1 and Total come out as whatever
                ' DIASM holds, for example 0.
                V.Cap1 = mCONCEPTOS("DIASM").Total
                V.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the work-risk incapacity (02D) as negative days times SueldoDiario, with DIAST
    ''' holding the positive day count. Example: 4 days at 150 gives DIAST 4 and Total -600.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02D")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias  
                    mCONCEPTOS("DIAST").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIAST").Total
                V.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 02E with the negative-days pattern, using DIASO as the counter. Captured
    ''' days write DIASO; uncaptured runs read it back into Cap1.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02E")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASO").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASO").Total
                V.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes unpaid leave (02F) as a deduction priced at SueldoDiario, with DIASP as the day
    ''' counter. Example: 1 day at 320 gives Total -320.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02F")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASP").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASP").Total
                V.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tardiness (02G) through DIASR with the same negative-days pattern. A captured Cap3
    ''' is taken as the amount itself, not converted from hours.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02G")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASR").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASR").Total
                V.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes suspension (02H) through DIASS with the same pattern. DIASS is written on captured
    ''' days and read otherwise, so the producer and consumer of DIASS must agree on order.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02H")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASS").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASS").Total
                V.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes paid leave (02I). Unlike the other 02 concepts, the days are not negated, so the
    ''' result is positive. Example: 3 days of DIASC at 200 gives Total 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02I")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASC").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASC").Total
                V.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes paternity leave (02P). A captured Cap1 is used directly as the amount without
    ''' multiplying by the wage, and Cap2 and Cap3 are ignored. Without capture, DPXP days are
    ''' priced positively at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02P")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    V.Total = V.Cap1
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DPXP").Total
                V.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes rest days taken for vacation (02J) as a negative amount using DIASX. Example: 5
    ''' days at 300 gives DIASX 5 and Total -1500.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim V As CLS_CONCEPTO = mCONCEPTOS("02J")
            If V.Capturado Then
                If V.Cap1 <> 0 Then    'si es dias 
                    mCONCEPTOS("DIASX").Total = V.Cap1
                    V.Total = V.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf V.Cap2 <> 0 Then 'si es importe
                    V.Total = V.Cap2
                ElseIf V.Cap3 <> 0 Then 'si es horas
                    V.Total = V.Cap3
                Else
                    V.Total = 0
                End If
            Else
                V.Cap1 = mCONCEPTOS("DIASX").Total
                V.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            V.Exento = 0
            V.Gravado = V.Total - V.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes commissions without checking Capturado: the first non-zero of Cap1, Cap2 or Cap3
    ''' becomes Total. If all are zero, Total keeps its previous value and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON("03").Cap1 <> 0 Then
                CON("03").Total = CON("03").Cap1
            ElseIf CON("03").Cap2 <> 0 Then
                CON("03").Total = CON("03").Cap2
            ElseIf CON("03").Cap3 <> 0 Then
                CON("03").Total = CON("03").Cap3
            End If
            CON("PGR1").Total += CON("03").Total
            CON("03").Exento = 0
            CON("03").Gravado = CON("03").Total - CON("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 04 and adds it to PGR1. Captured input is priced from the count and an
    ''' extra amount, and otherwise the figures come from a query on the attendance records.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As New DataTable
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TB As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim Dr As DataRow
            Dim ImpCuartosE As Double = 0
            Dim TotCuartosE As Integer = 0
            ' The reset makes an uncaptured run with no data end at 0, instead of keeping a total
            ' from before.
            CON("04").Total = 0

            If CON("04").Capturado Then
                ' The captured count in Cap1 is priced at the gPARAMS02.CuartosExtras rate, and
                ' Cap2 is added as a direct amount. Example: 4 at a rate of 150 plus 100 gives
                ' 700.
                CON("04").Total = CON("04").Cap1 * gPARAMS02.CuartosExtras
                CON("04").Total += CON("04").Cap2
            Else  'Leer columnas de Kardex_Asistencia
                ' The query is scoped by company key, worker key and the period's start and end
                ' dates. It also receives the rate and the upper-cased form key, and only its
                ' first row is read.
                dt = CLS_CALCULO.CalculoCuartosExtras(TB.ClaveCompania.Trim(),
                                                      TB.Clave.Trim(),
                                                      P.FechaInicial,
                                                      P.FechaFinal,
                                                      gPARAMS02.CuartosExtras,
                                                      gPARAMS02.ClaveFormulario.ToUpper.Trim())
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dr = dt.Rows(0)
                        ' IIf evaluates both arms and returns Object. A DBNull column becomes 0,
                        ' and TOTAL_CUARTOS is converted to Integer on assignment.
                        ImpCuartosE = IIf(Not IsDBNull(Dr("COSTO_TOTAL")), Dr("COSTO_TOTAL"), 0)
                        TotCuartosE = IIf(Not IsDBNull(Dr("TOTAL_CUARTOS")), Dr("TOTAL_CUARTOS"), 0)
                    End If
                    ' With an empty table, Cap1 and Total become 0 from the initial values. With a
                    ' Nothing table, Cap1 keeps its prior value and Total stays at the reset 0.
                    CON("04").Cap1 = TotCuartosE
                    CON("04").Total = ImpCuartosE
                End If
            End If
            CON("PGR1").Total += CON("04").Total
            CON("04").Exento = 0
            CON("04").Gravado = CON("04").Total - CON("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
