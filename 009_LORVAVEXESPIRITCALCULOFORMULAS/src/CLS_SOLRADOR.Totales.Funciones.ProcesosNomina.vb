' Runs one worker's payroll calculation as a fixed sequence of steps. The helpers here handle the
' "01A" foreign-currency case, turn captured values into totals for "P" and "D" concepts, add
' taxable amounts into PGR1 to PGR3, and work out the last hiring anniversary. Every step reads
' and writes the same concept objects, looked up by code, so each step sees the totals, captured
' values and flags left by earlier steps. Settings in gPARAMS02 choose branches such as the
' operating mode, the exchange rate and the ISPT variant. Helpers show errors in a message box and
' carry on, while the entry point shows the error and rethrows it.
Imports Procnasa.CORE.MEMORIA_LOCAL
Imports System.Data.SqlClient
Imports Procnasa.CORE.PRESENTACION.CATALOGOS
Imports Procnasa.CORE.CONTROLES
Imports System.Security.Cryptography
Imports Procnasa.CORE.DATOS.POP_DB
Imports Procnasa.CORE.DATOS
Imports Procnasa.CORE.LOGICA.POP_LOGICA
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.REPORTES
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.CONTROLES
Imports LORVAVEX.ESPIRIT.COMUN.FORMULARIOS
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports LORVAVEX.ESPIRIT.PROCESOS.VALIDACIONES
Imports LORVAVEX.ESPIRIT.CONTROLES.FUNCIONES


Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Handles "01A" only when at least one of its three captured values is nonzero. It then
    ''' derives concept 61 from half of the 01A total, and concept 50 from 61 less the CHEQ total.
    ''' Values typed into 61 or 50 take priority over the derived figures.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Any exception, including a missing concept code, is shown to the user and swallowed, so
        ' the caller carries on with whatever totals were already written.
        Try
            With mPERIODO
                Dim DiasDelMes As Integer = Date.DaysInMonth(VB.Year(.FechaInicial), VB.Month(.FechaInicial))
                Dim Dias_CHEQ As Double = mCONCEPTOS.Item("50").Total

                If mCONCEPTOS.Item("01A").Cap1 <> 0 Or
                        mCONCEPTOS.Item("01A").Cap2 <> 0 Or
                        mCONCEPTOS.Item("01A").Cap3 <> 0 Then

                    Dim SalarioDiario As Double
                    ' Cap1 is converted with the global exchange rate, while Cap3 is taken as an
                    ' amount already in local currency. For example, Cap1 = 100 with TipoCambio =
                    ' 20 gives a Total of 2000 and a SalarioDiario of 1000. If only Cap2 is
                    ' nonzero, neither branch runs, the 01A Total stays as it was and
                    ' SalarioDiario remains 0.
                    If mCONCEPTOS.Item("01A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                        SalarioDiario = mCONCEPTOS.Item("01A").Total / 2
                    ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                        SalarioDiario = mCONCEPTOS.Item("01A").Total / 2
                    End If

                    ' The first nonzero captured value of 61 wins, in the order Cap1, Cap2, Cap3.
                    ' Only when all three are zero is the amount derived.
                    If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                    ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                    ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                    Else
                        ' The derived value is written back as Cap1 and flagged Capturado, and an
                        ' incidence is recorded for the worker, so later passes treat it as
                        ' captured. For example, SalarioDiario 1000 minus a 65A total of 50 gives
                        ' 950.
                        mCONCEPTOS.Item("61").Total = SalarioDiario - mCONCEPTOS.Item("65A").Total
                        mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                        mCONCEPTOS.Item("61").Capturado = True
                        mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' A captured Cap1 for 50 is reduced by the CHEQ total and stored back into
                    ' Cap1. Each run therefore subtracts CHEQ again from the stored capture.
                    If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                        mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                    ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                    Else
                        ' If nothing is captured, 50 becomes 61 minus CHEQ. For example, 950 - 900
                        ' = 50, which is then saved as a captured value with an incidence.
                        mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total - mCONCEPTOS.Item("CHEQ").Total
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Checks each concept key, trimmed, for a substring match inside the ConceptosIETU text from
    ''' the global parameters. InStr returns a position, and any position above 0 counts as True.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each ObjConcepto As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, ObjConcepto.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Runs after all individual perception steps. It settles only perception concepts ("P") that
    ''' still have a zero Total, so totals already computed by earlier steps are left as they are.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal Operacion As String)
        Try

            For Each Objconcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only concepts still at zero get here, and only these have Exento and Gravado
                ' reset below. Perceptions with a nonzero Total keep the exempt and taxable split
                ' they already had.
                If Objconcepto.TipoConcepto.Trim.ToUpper = "P" And Objconcepto.Total = 0 Then
                    ' For a captured concept, the first nonzero of Cap1, Cap2 and Cap3 becomes the
                    ' Total. A concept that is not captured keeps its zero Total.
                    If Objconcepto.Capturado = True Then
                        If Objconcepto.Cap1 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap1
                        ElseIf Objconcepto.Cap2 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap2
                        ElseIf Objconcepto.Cap3 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap3
                        Else
                            Objconcepto.Total = 0
                        End If
                    End If

                    Objconcepto.Exento = 0
                    ' The whole Total counts as taxable only when ClaseCon is exactly "NORMAL".
                    ' The comparison does not trim, so any other class, or "NORMAL" with padding,
                    ' gives a taxable amount of 0.
                    Objconcepto.Gravado = IIf(Objconcepto.ClaseCon = "NORMAL", Objconcepto.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento code: 80, 86 and 79 respectively. Any other code adds nothing. For example,
    ''' Total 500 with Exento 200 adds 300. Because it adds with +=, calling it twice for the same
    ''' concept counts that amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mREGLAMENTO As Integer
            mREGLAMENTO = mCONCEPTO.Reglamento
            Select Case mREGLAMENTO
                Case 80
                    Dim o = mCONCEPTOS.Item("PGR1")
                    o.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    Dim o = mCONCEPTOS.Item("PGR2")
                    o.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    Dim o = mCONCEPTOS.Item("PGR3")
                    o.Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Settles every deduction concept ("D"). Unlike the perception pass, it has no zero-Total
    ''' filter, so a captured deduction always has its Total replaced by its captured value.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal AplicaSaldos As Boolean,
                            ByVal Operacion As String)
        Try

            For Each Objconcepto As CLS_CONCEPTO In mCONCEPTOS
                If Objconcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Objconcepto.Capturado = True Then
                        If Objconcepto.Cap1 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap1
                        ElseIf Objconcepto.Cap2 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap2
                        ElseIf Objconcepto.Cap3 <> 0 Then
                            Objconcepto.Total = Objconcepto.Cap3
                        Else
                            Objconcepto.Total = 0
                        End If
                    Else
                        ' For a concept that is not captured, the balance calculation runs only
                        ' when AplicaSaldos is set and the concept manages a balance. Otherwise
                        ' its existing Total is kept.
                        If AplicaSaldos = True Then
                            If Objconcepto.IsManejaSaldo = True Then
                                'Calcular Saldo de Prestamo
                                fnCALCULaSALDoCONCEPTo(Objconcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions never carry an exempt or taxable split, so both are zeroed for
                    ' every "D" concept, whichever branch ran.
                    Objconcepto.Exento = 0
                    Objconcepto.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Returns this year's anniversary of the hiring day if it already lies at least one calendar
    ''' day in the past. Otherwise it returns last year's. A 29 February hiring date becomes 28
    ''' February in any year that is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mUltimoAniversario As Date
        Dim mFechaIngreso As Date
        Dim mMES As Integer
        Dim mDia As Integer
        Dim CadenaAniversario As String

        mMES = FechaIngreso.Month
        mDia = FechaIngreso.Day

        ' Date.Now decides the year, so the result depends on the day the code runs.
        If mMES = 2 And mDia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                CadenaAniversario = CStr(mDia - 1) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
            Else
                CadenaAniversario = CStr(mDia) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
            End If
        Else
            CadenaAniversario = CStr(mDia) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as day/month/year text and is parsed with that exact layout.
        mFechaIngreso = DateTime.ParseExact(CadenaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff by day counts midnight crossings, so the anniversary itself falls in the
        ' previous-year branch. For example, someone hired on 15 March gets this year's 15 March
        ' from 16 March onward, but last year's 15 March on 15 March itself or any earlier day.
        If DateDiff(DateInterval.Day, mFechaIngreso, Date.Now) > 0 Then
            mUltimoAniversario = mFechaIngreso
        Else
            ' The leap-year check is repeated for the previous year. A 29 February anniversary
            ' that has not yet arrived in a leap year therefore falls back to 28 February of the
            ' year before.
            If mMES = 2 And mDia = 29 Then
                If Not Date.IsLeapYear((Date.Now.Year) - 1) Then
                    CadenaAniversario = CStr(mDia - 1) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
                Else
                    CadenaAniversario = CStr(mDia) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                CadenaAniversario = CStr(mDia) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
            End If

            mUltimoAniversario = DateTime.ParseExact(CadenaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return mUltimoAniversario
    End Function


#Region "CALCULO DE NOMINA"


    ''' <summary>
    ''' Proecsar Nomina
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mHORAsEXTRAS"></param>
    ''' <param name="mANUALES"></param>
    ''' <remarks></remarks>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' The order of calls matters. Every step reads and updates the same concept collection, so
        ' the day-count concepts come first, then the individual perceptions, then the catch-all
        ' perception pass, then totals, taxes, deductions and provisions.
        Try

            ' Workers whose CalcularNomina is False skip the whole sequence and take the single
            ' alternative call in the Else branch.
            If mTRABAJADOR.CalcularNomina Then
                'PASO 1
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day count here and its payment in PASO 2 run only when the period
                ' category, once trimmed, is exactly "SEMANAL".
                If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PASO 2
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Only the first character of Modo_Operacion is checked. "A" computes salary,
                ' while "C" computes the assimilated-salary concept instead. Any other value
                ' computes neither.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then p_01A_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                If mPERIODO.Categoria.Trim = "SEMANAL" Then p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PASO 3
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'la suma de Todas las percepciones
                'Calcula Importes Exentos y Gravados
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                'PASO 4
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULA DEDUCCIONES GRAVADOS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Calcula Ajuste Saldos de las deducciones
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                'PASO 7: IMSS E INFONAVIT

                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case Else
                    End Select
                Else
                    ' A period ISPT table of "99" selects one of three ISPT routines by
                    ' ISPTProyectaPeriodo (1, 2 or 3). Any other setting calculates no ISPT in
                    ' this branch. Every other table code goes through the table-based routine.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' IMSS is deducted only in mode "A", the same mode that computes salary. The
                ' provision block further down uses the same test.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC runs a second time, after the deductions and provisions, so the final
                ' perception total reflects everything the later steps wrote. Only after that are
                ' the deduction total and the CHEQ concept calculated.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                'Se procesa inclusive aquellos trabajadores que no cacular nomina.
                'Actualiza obligaciones y deducciones por baja de trabajador.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' Unlike the helpers, this handler shows the message and then rethrows. The caller
            ' therefore sees the failure of this worker's calculation.
            MessageBox.Show("CLS_SOLRADOR.ProcesarCalculo : " & ex.Message)
            Throw
        End Try


    End Sub


#End Region


End Class
