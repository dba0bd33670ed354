' Computes one worker's day counts for a payroll period and the employer provisions derived from
' them. The day counts are vacation, in-force days, absences, special permits, rest and
' disability; the provisions are social security, INFONAVIT, year-end bonus and vacations. Every
' method writes its result into the Total (and sometimes Cap1, Exento, Gravado) of a keyed concept
' in mCONCEPTOS and reads other concepts' Totals, so call order matters. Absence counts (DIAS*,
' DINCAP, DAUS) must be set before c_DVIG_DiasTrabajados and c_SEPD_SeptimoDia. Those, plus DNOM,
' DVAC, DPEND, DIASC and DIASZ, must be set before the provision methods. Shared read-only inputs
' come from global settings (gPARAMS02) and global DataTables, and every method shows any
' exception in a message box and continues, leaving whatever it had already written.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.Procesos

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
    '-----------------------------------------------------------------------------------------------------------------


    '--
    Function c_DIAS_DiasVacaciones(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured DVAC overrides the worker's value only when Cap1 is nonzero; a captured zero,
        ' or an uncaptured worker value of zero or less, leaves the existing Total untouched.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DVAC").Capturado = True) Then
                        If ((.Item("DVAC").Cap1 <> 0)) Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim DiasVacaciones As Integer = mTRABAJADOR.DiasVacaciones
                        If (DiasVacaciones > 0) Then
                            .Item("DVAC").Total = DiasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The exception is reported and swallowed, so the payroll run goes on to the next
            ' formula with DVAC unchanged.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '--
    Function c_DVIG_DiasTrabajados(
          ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Day accumulators are Double because concept Totals can hold fractional days.
        Dim DiasTrabajadosTrabajador As Double = 0
        Dim DiasNoTrabajadosTrabajador As Double = 0
        Dim FechaIniVac, FechaFinVac As Date
        Dim TrabajadorTmp As CLS_TRABAJADORc
        Try
            ' Assigned inside the Try so the Catch block can name the worker's Clave in its
            ' message.
            TrabajadorTmp = mTRABAJADOR
            With TrabajadorTmp
                With mCONCEPTOS
                    ' A captured DVIG takes Cap1 as is, even zero, and skips every adjustment
                    ' below, including the floor at zero.
                    If (.Item("DVIG").Capturado = True) Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        'Sacar los Faltantes, Faltas Injustificadas, Incapacidades, Permisos con Sueldo, Vacaciones, Ausentismo Institucional
                        DiasTrabajadosTrabajador =
                            .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                        ' Non-worked days sum nine absence concepts, including DIASU but not
                        ' DIASJ, and are subtracted later only when PagoVigencia is "NO".
                        DiasNoTrabajadosTrabajador = (.Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                                                        .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total)
                        ' Starting value: worker's DiasTrabajados minus vacation Cap1 and the
                        ' DIASC, DIASX, DPXP and DIASZ totals. Example: 7 worked, DVAC.Cap1 1,
                        ' others 0 gives 6.
                        .Item("DVIG").Total = TrabajadorTmp.DiasTrabajados - DiasTrabajadosTrabajador
                        '20140225
                        If ((Mid(mPERIODO.Categoria.Trim, 1, 1) = "S") And (.Item("DVIG").Total > 6)) Then
                            ' For a period whose trimmed Categoria starts with "S", the count is
                            ' capped at 6, so 7 becomes 6 while 5 stays 5.
                            .Item("DVIG").Total = 6 'Si es Semanal
                        End If

                        ' When vigencia is not paid, non-worked days are deducted, except that a
                        ' full absence resets to the full period length. Example: category "S"
                        ' with 6 or more non-worked days gives 6 instead of 0. Category "Q" with
                        ' 15 or more gives 15 only when PagoConfianza is set. Any other category,
                        ' or fewer days, subtracts: 6 minus 2 non-worked gives 4.
                        If (gPARAMS02.PagoVigencia = "NO") Then
                            '20140225
                            If ((Mid(mPERIODO.Categoria.Trim, 1, 1) = "S") And (DiasNoTrabajadosTrabajador >= 6)) Then
                                .Item("DVIG").Total = 6 'Si es Semanal
                            ElseIf ((Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q") And (DiasNoTrabajadosTrabajador >= 15) And (gPARAMS02.PagoConfianza)) Then
                                .Item("DVIG").Total = 15 'Si es Quincenal
                            Else
                                ' An empty Categoria yields "" from Mid, so neither branch above
                                ' matches and the plain subtraction applies.
                                .Item("DVIG").Total -= DiasNoTrabajadosTrabajador
                            End If
                        End If
                        ' TipoCorteVacaciones "A" takes the window from the period's cut dates;
                        ' any other value uses the period's own start and end dates.
                        If (gPARAMS02.TipoCorteVacaciones = "A") Then
                            FechaIniVac = mPERIODO.FechaCorteInicial 'Series
                            FechaFinVac = mPERIODO.FechaCorteFinal  'Series
                        Else
                            FechaIniVac = mPERIODO.FechaInicial
                            FechaFinVac = mPERIODO.FechaFinal
                        End If

                        ' Both bounds are inclusive; a last movement inside the window moves the
                        ' window start up to that date.
                        If (TrabajadorTmp.FechaUltimoMov >= FechaIniVac) And (TrabajadorTmp.FechaUltimoMov <= FechaFinVac) Then
                            FechaIniVac = TrabajadorTmp.FechaUltimoMov
                        End If

                        Dim QueryVAC As String = "(CLAVE_TRABAJADOR = '" & TrabajadorTmp.Clave.Trim & "')" &
                            " and (fecha >= '" & Format(FechaIniVac, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinVac, "dd/MM/yyyy") & "')" &
                            " and (CLAVE_AUSENTISMO ='V')"
                        Dim ArregloREG As DataRow() = gdtVACACIONES.Select(QueryVAC) 'Inasistencias
                        Dim total_dias As Integer = ArregloREG.Length
                        ' Floors the result at zero. Example: category "Q" without PagoConfianza,
                        ' 15 days minus 17 non-worked gives -2, stored as 0.
                        If (.Item("DVIG").Total < 0) Then
                            .Item("DVIG").Total = 0 'No puede Haber Vigencias Negativas
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key so the failing record can be found.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TrabajadorTmp.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '-
    '----------------------------------------------------------------------------------------------------------------
    Function c_SEPD_SeptimoDia(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SeptimoDia As Double
        Dim fSeptimoDia As Double
        Dim TrabajadorTmp As CLS_TRABAJADORc
        Try
            TrabajadorTmp = mTRABAJADOR
            With mCONCEPTOS
                ' Each absence day is weighted by this factor before pricing, except DIASO, which
                ' is priced unweighted.
                fSeptimoDia = 1.16
                .Item("SEPD").Total = 0
                If (gPARAMS02.PagoVigencia = "NO") Then
                    SeptimoDia = .Item("DNOM").Total / 6
                Else
                    SeptimoDia = .Item("DVIG").Total / 6
                End If
                '20130223 
                .Item("SEPD").Cap1 = 0
                ' SEPD Cap1 and Total are cleared on every call, so later formulas that read SEPD
                ' see the value left here.
                .Item("SEPD").Total = 0
                ' Pricing runs only when vigencia is not paid and fewer than 7 ausentismo days are
                ' recorded. Each absence concept with at least one day writes its own target
                ' concept. Cap1 gets the raw count, and Total and Gravado get the priced amount.
                ' Exento gets 0. Concepts under one day keep whatever values they already had.
                If ((gPARAMS02.PagoVigencia = "NO") And (.Item("DAUS").Total < 7)) Then
                    Dim DiasDescansados As Double
                    If (.Item("DIASF").Total >= 1) Then
                        ' Example: 2 DIASF days times 1.16 is 2.32, truncated to two decimals. At
                        ' SueldoDiario 200 this gives 02A Total and Gravado of -464.
                        DiasDescansados = .Item("DIASF").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02A").Cap1 = .Item("DIASF").Total
                        .Item("02A").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02A").Exento = 0
                        .Item("02A").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    ' DIASJ is priced here into 02L but is not part of the non-worked sum used by
                    ' c_DVIG_DiasTrabajados.
                    If (.Item("DIASJ").Total >= 1) Then
                        DiasDescansados = .Item("DIASJ").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02L").Cap1 = .Item("DIASJ").Total
                        .Item("02L").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02L").Exento = 0
                        .Item("02L").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIASM").Total >= 1) Then
                        DiasDescansados = .Item("DIASM").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02C").Cap1 = .Item("DIASM").Total
                        .Item("02C").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02C").Exento = 0
                        .Item("02C").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIAST").Total >= 1) Then
                        DiasDescansados = .Item("DIAST").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02D").Cap1 = .Item("DIAST").Total
                        .Item("02D").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02D").Exento = 0
                        .Item("02D").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIASO").Total >= 1) Then
                        ' DIASO is neither weighted nor truncated. Example: 3 days at SueldoDiario
                        ' 200 gives -600 in 02E.
                        DiasDescansados = .Item("DIASO").Total
                        .Item("02E").Cap1 = .Item("DIASO").Total
                        .Item("02E").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02E").Exento = 0
                        .Item("02E").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIASP").Total >= 1) Then
                        DiasDescansados = .Item("DIASP").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02F").Cap1 = .Item("DIASP").Total
                        .Item("02F").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02F").Exento = 0
                        .Item("02F").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIASR").Total >= 1) Then
                        DiasDescansados = .Item("DIASR").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02G").Cap1 = .Item("DIASR").Total
                        .Item("02G").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02G").Exento = 0
                        .Item("02G").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If (.Item("DIASS").Total >= 1) Then
                        DiasDescansados = .Item("DIASS").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02H").Cap1 = .Item("DIASS").Total
                        .Item("02H").Total = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                        .Item("02H").Exento = 0
                        .Item("02H").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario * -1
                    End If
                    ' DIASC and DIASX are priced with a positive sign into 02I and 02J, so they
                    ' add pay where the other absence concepts deduct it.
                    If (.Item("DIASC").Total >= 1) Then
                        DiasDescansados = .Item("DIASC").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02I").Cap1 = .Item("DIASC").Total
                        .Item("02I").Total = DiasDescansados * mTRABAJADOR.SueldoDiario
                        .Item("02I").Exento = 0
                        .Item("02I").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario
                    End If
                    If (.Item("DIASX").Total >= 1) Then
                        DiasDescansados = .Item("DIASX").Total * fSeptimoDia
                        DiasDescansados = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescansados, 2)
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        .Item("02J").Total = DiasDescansados * mTRABAJADOR.SueldoDiario
                        .Item("02J").Exento = 0
                        .Item("02J").Gravado = DiasDescansados * mTRABAJADOR.SueldoDiario
                    End If

                    ' DAUS is rebuilt as the sum of nine absence counts, including DIASJ and
                    ' excluding DIASU. This overwrites the value that the provision methods later
                    ' read as DiasIncap.
                    If ((gPARAMS02.PagoVigencia = "NO") And (.Item("DAUS").Total < 7)) Then
                        .Item("DAUS").Total =
                            .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                            .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                    End If

                End If
            End With
        Catch ex As Exception
            ' Reports the worker key and continues; concepts priced before the failure keep their
            ' new values.
            MessageBox.Show("c_SEPD_SeptimoDia (" & TrabajadorTmp.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------
    Function c_DAUS_DiasAusentismos(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured flag or a nonzero Cap1 makes Cap1 the Total, so a captured zero
                    ' forces 0. Otherwise the worker's DiasAusentismo is used.
                    If ((.Item("DAUS").Cap1 <> 0) Or (.Item("DAUS").Capturado = True)) Then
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
    '----------------------------------------------------------------------------------------------------------------
    Function c_DPE_DiasPermisoEspecial(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim Periodo = mPERIODO
                With mCONCEPTOS
                    ' Writes the period dates to debug output on every call, and again at the end
                    ' with the count.
                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & Periodo.FechaInicial & "   FechaFinal : " & Periodo.FechaFinal)
                    Dim dtAusentismos As DataTable
                    Dim Registros As String
                    Dim ArregloREG As DataRow()
                    Dim total_dias As Integer
                    ' If the worker has no ausentismo table, total_dias keeps its default 0 and
                    ' DPE is set to 0.
                    dtAusentismos = mTRABAJADOR.GetAusentismos
                    If (Not dtAusentismos Is Nothing) Then
                        ' The DataTable expression uses #MM/dd/yyyy# date literals with both ends
                        ' inclusive and keeps only type 'PE'. Each matching row counts as one day.
                        Registros = "(fecha_ausentismo>=#" & Format(Periodo.FechaInicial, "MM/dd/yyyy") & "#)" &
                                    " AND (fecha_ausentismo<=#" & Format(Periodo.FechaFinal, "MM/dd/yyyy") & "#)" &
                                    " AND (tipo_ausentismo IN ('PE'))"
                        ArregloREG = dtAusentismos.Select(Registros)
                        total_dias = ArregloREG.Length
                    End If
                    ' Writes the period and the resulting count to debug output only; it has no
                    ' effect on the computed value.
                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & Periodo.FechaInicial & "   FechaFinal : " & Periodo.FechaFinal & "  total: " & total_dias)
                    .Item("DPE").Total = total_dias
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    Function c_DDESC_DiasDescanso(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' Copies the worker's DiasDescanso with no capture override, so any Cap1 typed
                ' into DDESC is ignored.
                mCONCEPTOS.Item("DDESC").Total = .DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    '---------------------------------------
    Function c_DINCAP_DiasIncapacidad(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same rule as DAUS: a captured flag or a nonzero Cap1 wins, otherwise the
                ' worker's DiasIncapacidad is used.
                If ((.Item("DINCAP").Cap1 <> 0) Or (.Item("DINCAP").Capturado = True)) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The base is the daily UMA when the PIMSP concept's AplicaUma is "SI", otherwise
                ' the minimum wage. Example: base 100 gives LimiteA 2500 and SMD 300.
                Dim SB As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim LimiteA As Double = SB * 25
                Dim SMD As Double = SB * 3

                Dim Enfermedad, ExcedenteA, DineroFijo, Rentas, InvalidezVida, Guarderia, IV_ST As Double
                Dim Retiro, CV_P, APINF As Double
                Dim qPorcIMMS As DataRow()
                Dim rPorcIMMS As DataRow
                ' Takes the newest rate row whose FECHA is not after now. With no row, every rate
                ' stays 0, and only the risk component can be nonzero.
                qPorcIMMS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If (qPorcIMMS.Length > 0) Then
                    rPorcIMMS = qPorcIMMS(0)
                    Enfermedad = rPorcIMMS("cfp")
                    ExcedenteA = rPorcIMMS("cpp")
                    DineroFijo = rPorcIMMS("pdp")
                    Rentas = rPorcIMMS("crpp")
                    InvalidezVida = rPorcIMMS("ivp")
                    Guarderia = rPorcIMMS("guard")
                    IV_ST = rPorcIMMS("ivst")
                    ' Only these three rates tolerate DBNull and default to 0; the columns read
                    ' above must hold numeric values.
                    Retiro = IIf(Not IsDBNull(rPorcIMMS("retiro")),
                                                        rPorcIMMS("retiro"), 0)
                    CV_P = IIf(Not IsDBNull(rPorcIMMS("cvp")),
                                                        rPorcIMMS("cvp"), 0)
                    APINF = IIf(Not IsDBNull(rPorcIMMS("APINF")),
                                                        rPorcIMMS("APINF"), 0)
                End If
                ' Assigning Double totals to Integer rounds them with VB's banker's rounding, so
                ' 2.5 becomes 2 and 3.5 becomes 4.
                Dim DiasIncap As Integer = .Item("DAUS").Total
                Dim Faltantes As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                ' Contributable days: nominal, seventh-day, vacation, pending, DIASC and DIASZ
                ' totals. Disability and DIASM/DIAST days (Faltantes) are subtracted per component
                ' below.
                Dim DiasJornada As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                '
                Dim qRgtosPatronales As DataRow()
                Dim rRgtosPatronales As DataRow
                Dim Riesgos As Double
                ' The risk percentage comes from the first employer-registration row for the
                ' worker's key, or 0 when the worker has none.
                qRgtosPatronales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If (qRgtosPatronales.Length > 0) Then
                    rRgtosPatronales = qRgtosPatronales(0)
                    Riesgos = rRgtosPatronales("RIESGO_TRABAJO")
                Else
                    Riesgos = 0
                End If

                ' This component is priced on the base SB, not on the worker's integrated wage.
                ' Example: SB 100, 15 days, 1 faltante, rate 20.4 gives 100 times 14 times 0.204,
                ' which is 285.6.
                Dim Enfermedad__ = (SB * (DiasJornada - Faltantes) * (Enfermedad / 100))
                ' o	Excedente A = (SB - 3 SM) * (Dias Jornada - Faltantes) * (% Patronal Excedente A/100)
                Dim ExcedenteA__ As Double = If(mTRABAJADOR.SueldoIntegrado > SMD, (mTRABAJADOR.SueldoIntegrado - SMD) * (DiasJornada - Faltantes) *
                                            (ExcedenteA / 100), 0)
                ' Dinero fijo and rentas subtract only Faltantes; the remaining components also
                ' subtract the DAUS days.
                Dim DineroFijo__ As Double = mTRABAJADOR.SueldoIntegrado * (DiasJornada - Faltantes) * (DineroFijo / 100)
                Dim Rentas__ As Double = mTRABAJADOR.SueldoIntegrado * (DiasJornada - Faltantes) * (Rentas / 100)
                ' The worker's risk percentage applies to the integrated wage over days net of
                ' both ausentismo and faltantes.
                Dim Riesgos__ As Double = mTRABAJADOR.SueldoIntegrado * (DiasJornada - (DiasIncap + Faltantes)) * (Riesgos / 100)
                Dim InvalidezVida__ As Double
                ' At or above 25 times SB, the wage base is replaced by SB times IV_ST, so higher
                ' wages stop raising this component.
                If (mTRABAJADOR.SueldoIntegrado >= LimiteA) Then
                    InvalidezVida__ = SB * IV_ST * (DiasJornada - (DiasIncap + Faltantes)) * (InvalidezVida / 100)
                Else
                    InvalidezVida__ = mTRABAJADOR.SueldoIntegrado * (DiasJornada - (DiasIncap + Faltantes)) * (InvalidezVida / 100)
                End If
                Dim Guarderia__ As Double = mTRABAJADOR.SueldoIntegrado * (DiasJornada - (DiasIncap + Faltantes)) * (Guarderia / 100)
                '
                Dim CV__PROV As Double
                Dim CV_P__
                ' The CV provision follows the same cap rule as invalidez y vida, switching to SB
                ' times IV_ST at the LimiteA threshold.
                If (mTRABAJADOR.SueldoIntegrado >= LimiteA) Then
                    CV__PROV = SB * IV_ST * (DiasJornada - (DiasIncap + Faltantes)) * (CV_P / 100)
                    CV_P__ = SB * (APINF / 100)
                Else
                    CV__PROV = mTRABAJADOR.SueldoIntegrado * (DiasJornada - (DiasIncap + Faltantes)) * (CV_P / 100)
                    CV_P__ = mTRABAJADOR.SueldoIntegrado * (APINF / 100)
                End If
                '

                .Item("PROIV").Total = InvalidezVida__
                ' Invalidez and CV are also stored in their own concepts so they can be reported
                ' apart from the PIMSP total.
                .Item("PROCV").Total = CV__PROV
                ' The PIMSP total is the sum of these eight computed components; a negative day
                ' difference makes a component negative.
                Dim total As Double = Enfermedad__ + ExcedenteA__ + DineroFijo__ + Rentas__ + Riesgos__ + InvalidezVida__ + Guarderia__ + CV__PROV
                .Item("PIMSP").Total = total
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasIncap As Integer = .Item("DAUS").Total
                    Dim DiasJornada As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                    ' Five percent of the integrated wage over nominal-based days minus DAUS.
                    ' Example: wage 300, 15 days, 1 ausentismo day gives 300 times 14 times 0.05,
                    ' which is 210.
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (DiasJornada - (DiasIncap)) * 0.05)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '--
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' DateDiff by year counts calendar-year boundaries crossed, so hired Dec 31 with
                ' period ending Jan 1 gives 1 + 1 = 2. The value is matched as text against the
                ' antiguedad column.
                Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim Aguinaldo As Double
                Dim DiasAgui As Integer
                Dim qTipoIntegr As DataRow()
                Dim rTipoIntegr As DataRow
                ' With no row for this worker type and seniority, Aguinaldo stays 0 and PROAG is
                ' written as 0.
                qTipoIntegr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If (qTipoIntegr.Length > 0) Then
                    rTipoIntegr = qTipoIntegr(0)
                    DiasAgui = rTipoIntegr("dias_aguinaldo")
                    ' Annual bonus days prorated over 365 and applied to paid days. Example: 15
                    ' bonus days, 15 paid days, SueldoDiario 200 gives 45000 / 365, which is about
                    ' 123.29.
                    Aguinaldo = (DiasAgui / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = Aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the result goes into the AGUI
    ''' concept.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim Aguinaldo As Double
                Dim DiasAgui As Integer
                Dim qTipoIntegr As DataRow()
                Dim rTipoIntegr As DataRow
                qTipoIntegr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If (qTipoIntegr.Length > 0) Then
                    rTipoIntegr = qTipoIntegr(0)
                    ' Assigning dias_aguinaldo to an Integer rounds any fractional table value
                    ' before prorating.
                    DiasAgui = rTipoIntegr("dias_aguinaldo")
                    Aguinaldo = (DiasAgui / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = Aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Seniority uses the same year-boundary count plus one as the bonus provisions, so
                ' the same table row is found.
                Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim qTipoIntegr As DataRow()
                Dim rTipoIntegr As DataRow
                Dim PVacaciones As Double
                qTipoIntegr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If (qTipoIntegr.Length > 0) Then
                    rTipoIntegr = qTipoIntegr(0)
                    ' Example: 12 vacation days, 15 paid days, SueldoDiario 200 gives 12 / 365
                    ' times 15 times 200, which is about 98.63.
                    Dim DiasVaca As Integer = rTipoIntegr("dias_vacaciones")
                    PVacaciones = (DiasVaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' With no matching row, PVacaciones keeps its default 0, so PVAC is cleared rather
                ' than left at a previous value.
                .Item("PVAC").Total = PVacaciones

            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
End Class
