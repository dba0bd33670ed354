' Runs the per-worker payroll and year-end bonus calculations of CLS_TELBEREN and supplies the
' summing steps they end with. Every routine works on one shared concept collection. Each reads
' and writes entries by key (captured values Cap1 to Cap3, Total, Exento, Gravado), so each step
' finds whatever earlier steps left there. ProcesarCalculoNomina and ProcesarCalculoAguinaldo set
' the order: day counts and perceptions, then exempt and taxable totals, tax and deductions, then
' net totals and the payroll tax. A worker not flagged for calculation gets only
' c_NO_CALCULADO_INCAPACITADO. The helper routines show any exception in a message box and carry
' on, while the two process methods show it and rethrow it.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports LORVAVEX.ESPIRIT.MOD_COMPUTOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_LAYOUT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.DATOS.MOD_FORMULAS.DiasVacaciones
Imports LORVAVEX.DATOS.MOD_FORMULAS.FondoAhorro

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Adds the Exento amount of every concept in the collection, with no filter on type or
    ''' Reglamento, and assigns the sum to EXEN's Total. Because the result is assigned rather than
    ''' added, a repeated call on the same inputs gives the same figure. Like the other c_ functions
    ''' here it never sets a return value, so it returns Nothing and is used through Call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        '--------------------------------------------
        '      CONDICIONES
        '       D->79, 86, 80
        '--------------------------------------------
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mCUENTA As Double
            mCUENTA = 0.0#
            '--------------------------------------------
            '       TOTAL DE PERCEPCIONES EXENTAS
            '--------------------------------------------
            For Each oCONCEPTO In mCONCEPTOS
                mCUENTA += oCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = mCUENTA
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits taxable amounts by Reglamento: Gravado of concepts with 80 goes to PGR1, 86 to PGR2
    ''' and 79 to PGR3, and any other Reglamento adds nothing. For example, Gravado 300 and 120
    ''' under 80 plus 50 under 86 give PGR1 = 420, PGR2 = 50 and PGR3 = 0.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        '--------------------------------------------
        '      CONDICIONES
        '       D->79, 86, 80
        '--------------------------------------------
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mCUENTA_PGR1, mCUENTA_PGR2, mCUENTA_PGR3 As Double
            mCUENTA_PGR1 = 0.0#
            mCUENTA_PGR2 = 0.0#
            mCUENTA_PGR3 = 0.0#
            '--------------------------------------------
            '       TOTAL DE PERCEPCIONES GRAVADAS
            '--------------------------------------------
            For Each oCONCEPTO In mCONCEPTOS
                Select Case oCONCEPTO.Reglamento
                    Case 80 'P
                        mCUENTA_PGR1 += oCONCEPTO.Gravado
                    Case 86 'V
                        mCUENTA_PGR2 += oCONCEPTO.Gravado
                    Case 79 'O
                        mCUENTA_PGR3 += oCONCEPTO.Gravado
                End Select
            Next
            ' The three buckets are overwritten, not added to, so any amounts
            ' fnREGLAMENTO_IMPUESTOS accumulated into them before this call are replaced.
            mCONCEPTOS("PGR1").Total = mCUENTA_PGR1
            mCONCEPTOS("PGR2").Total = mCUENTA_PGR2
            mCONCEPTOS("PGR3").Total = mCUENTA_PGR3
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    '###########################################################
    '*** CONTROL DE CAMBIOS PARA EL CALCULO DE LA NOMINA EN PRO.PERM
    '*** "IMPUESTOS SOBRE NOMINA" --- 2.- CALCULO PARA SN
    '###########################################################
    '19 Octubre 2000
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        '--------------------------------------------
        '      CONDICIONES
        '       D->2%SN
        '--------------------------------------------
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mFACTOR As String


            '--------------------------------------------
            '       TOTAL DE DOS POR CIENTO SN
            '--------------------------------------------
            mCONCEPTOS("2%SN").Total = 0.0#
            ' 2%SN was cleared just above, so each call starts the sum from zero and a rerun gives
            ' the same result.
            For Each oCONCEPTO In mCONCEPTOS
                ' The key is looked up between commas, so it matches only a whole entry of
                ' Conceptos2pSn: key "1" matches neither "01A," nor "21,". Every entry in that
                ' list, including the last, must end with a comma.
                mFACTOR = ("," & oCONCEPTO.Clave.Trim & ",")
                ' InStr returns the match position, or 0 when absent. With Option Strict Off it is
                ' combined by And with Booleans, where True is -1, so the expression stays nonzero
                ' only when the key is listed and the concept is a perception (type P) with a
                ' nonzero Total and Totaliza set. And does not short-circuit, so every test is
                ' evaluated for every concept.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mFACTOR) And (oCONCEPTO.TipoConcepto.Trim = "P") And (Not oCONCEPTO.Total = 0.0#) And (oCONCEPTO.Totaliza)) Then
                    ' Each qualifying Total is scaled by the configured rate. With a rate of 0.02,
                    ' perceptions of 1000 and 500 add 20 and 10, leaving 2%SN at 30.
                    mCONCEPTOS("2%SN").Total += oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used for a worker whose CalcularNomina flag is off. Incapacity, vacation and absence days
    ''' are still copied from the worker record into DINCAP, DVAC and DAUS, so they show even though
    ''' no amounts are calculated.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            '-----------------------------------------------------------
            '       CALCULO DE NOMINA DE PAGO CON TARJETA O CHEQUE EN BANCO
            '-----------------------------------------------------------
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                ' TipoPago is trimmed and upper-cased before the comparison, so "tarjeta " also
                ' matches. Card or cheque payment clears only CHEQ; any other value clears only
                ' TOTA, and the other total keeps whatever it held.
                mCONCEPTOS("CHEQ").Total = 0.0#
            Else
                mCONCEPTOS("TOTA").Total = 0.0#
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    '             CLAVE 01A DIVISAS EXTRANJERAS
    '----------------------------------------------------------
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        ' Runs only when "01A" has a captured value. Its Total comes from Cap1 or Cap2 converted by
        ' TipoCambio, or else from Cap3 taken as already converted. Half of that Total is the
        ' basis for "61".
        Try
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mULTIMO, mEXTRANJERA As Double
            mEXTRANJERA = 0
            mULTIMO = 0
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            mULTIMO = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            mEXTRANJERA = oCONCEPTOS("50").Total
            '------------------------------------------------
            '    EXTRANJERA
            '------------------------------------------------
            If (oCONCEPTOS("01A").Cap1 <> 0 Or oCONCEPTOS("01A").Cap2 <> 0 Or oCONCEPTOS("01A").Cap3 <> 0) Then
                '-------------------------------------------
                '    EN CASO DE CAPTURARLA EN PRIMER CAPTURA
                '-------------------------------------------
                Dim mPOREX As Double
                ' If Cap1 is not set, Cap2 is converted by TipoCambio in the same way; Cap3 is
                ' used only when neither is set.
                If (oCONCEPTOS("01A").Cap1 <> 0) Then
                    ' Worked case: Cap1 = 100 with TipoCambio = 20 gives a Total of 2000 and
                    ' mPOREX of 1000. The enclosing test ensures one of the three branches runs,
                    ' so mPOREX is always set from the new Total.
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    mPOREX = oCONCEPTOS("01A").Total / 2
                ElseIf oCONCEPTOS("01A").Cap2 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap2 * gPARAMS02.TipoCambio
                    mPOREX = oCONCEPTOS("01A").Total / 2
                ElseIf oCONCEPTOS("01A").Cap3 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap3
                    mPOREX = oCONCEPTOS("01A").Total / 2
                End If
                ' A captured value on 61 wins over the derived one, checked in the order Cap1,
                ' Cap2, Cap3.
                If (oCONCEPTOS("61").Cap1 <> 0) Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap1
                ElseIf (oCONCEPTOS("61").Cap2 <> 0) Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap2
                ElseIf (oCONCEPTOS("61").Cap3 <> 0) Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap3
                Else
                    ' With nothing captured, 61 becomes half the 01A Total less 65A's Total as it
                    ' stands at this moment. Continuing the example, 1000 - 150 = 850. A 65A Total
                    ' above the half gives a negative figure.
                    oCONCEPTOS("61").Total = mPOREX - oCONCEPTOS("65A").Total
                    ' Storing the result in Cap1 and setting Capturado makes 61 look captured. If
                    ' this collection is processed again, the Cap1 branch above keeps 850 instead
                    ' of recalculating. InsertIncidencia is then called with the worker's Clave.
                    oCONCEPTOS("61").Cap1 = oCONCEPTOS("61").Total
                    oCONCEPTOS("61").Capturado = True
                    oCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' 50 is built from 61's final Total, so this block has to stay after the 61 block.
                If (oCONCEPTOS("50").Cap1 <> 0) Then
                    ' A captured Cap1 on 50 is reduced by CHEQ's Total and written back into Cap1
                    ' itself, not only into the Total. Each pass through this branch subtracts
                    ' CHEQ again from whatever Cap1 holds at that time.
                    oCONCEPTOS("50").Cap1 = oCONCEPTOS("50").Cap1 - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf (oCONCEPTOS("50").Cap2 <> 0) Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
                ElseIf (oCONCEPTOS("50").Cap3 <> 0) Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
                Else
                    ' With nothing captured on 50, it becomes 61 less CHEQ: 850 - 300 = 550. This
                    ' is stored in Cap1 and marked Capturado like 61, so a later pass takes the
                    ' Cap1 branch above, which subtracts CHEQ's Total from it once more.
                    oCONCEPTOS("50").Cap1 = oCONCEPTOS("61").Total - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Global.System.Object
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                If (InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim) <> 0) Then
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------
    '     CALCULO DEL REGLAMENTO DE LOS IMPUESTOS
    '-----------------------------------------------------------------
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds one concept's taxable part, Total minus Exento, to the bucket for its
            ' Reglamento, using the same 80/86/79 to PGR1/PGR2/PGR3 mapping as
            ' c_PGR1_PERCEPCION_GRAVADA_. Total 500 with Exento 200 under 86 adds 300 to PGR2. It
            ' accumulates, so calling it twice for one concept counts that concept twice; other
            ' Reglamento values change nothing.
            Select Case mCONCEPTO.Reglamento
                Case 80 'P
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'V
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'O
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    '  procedimento aplica las deducciones en general llenado dos "campos": TOTAL y GRAVADO
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                ' Only deduction concepts are touched, with TipoConcepto compared trimmed and
                ' upper-cased. Perceptions and every other type keep all their fields.
                If (oCONCEPTO.TipoConcepto.Trim.ToUpper() = "D") Then
                    ' A captured deduction takes its first nonzero capture, Cap1 before Cap2
                    ' before Cap3, and its Total drops to 0 when all three are 0. If it is not
                    ' captured, fnCALCULaSALDoCONCEPTo is called with mSALDOS and Operacion, but
                    ' only when AplicaSaldos is True and the concept IsManejaSaldo. A deduction
                    ' that is neither keeps its current Total.
                    If (oCONCEPTO.Capturado) Then
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    ElseIf (AplicaSaldos AndAlso oCONCEPTO.IsManejaSaldo) Then
                        '-------------------------------------------
                        '        SALDOS
                        '---------------------------------------------
                        Call fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                    End If
                    ' Exento and Gravado are cleared on every deduction, captured or not.
                    ' ProcesarCalculoNomina calls this after c_EXEN_EXENTOS_NOMINA_ and
                    ' c_PGR1_PERCEPCION_GRAVADA_, so the clearing does not alter the EXEN and PGR1
                    ' to PGR3 figures already set in that pass.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso from its own day on, relative to
    ''' Date.Now; otherwise it returns last year's. The result depends on the clock at
    ''' run time, not on the period dates.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day
        Dim FechaANALISIS As Date

        Dim mFechaUltimoAniversario As String

        'Cuando la fecha de ingreso es el 29 de Febrero
        If mMes = 2 And mDia = 29 Then
            ' A 29 February hire date has no anniversary in a non-leap year, so 28 February of the
            ' current year is used instead. In a leap year the general path below builds 29/2.
            If Date.IsLeapYear(Date.Now.Year) = False Then

                mFechaUltimoAniversario = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year.ToString()

                ' The jump skips the general assignment below, which would otherwise replace the
                ' 28 February text with 29/2, a day that does not exist in that year.
                GoTo salta1
            End If
        End If

        mFechaUltimoAniversario = mDia & "/" & mMes & "/" & Date.Now.Year.ToString()
salta1:
        ' The text is built as day/month/year and read with that exact pattern, whatever the
        ' current culture.
        FechaANALISIS = Date.ParseExact(mFechaUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts day boundaries between the built date, which is at midnight, and
        ' Date.Now. An anniversary falling today therefore gives 0 and counts as reached. Example:
        ' hired 15/6/2010 and run on 20/3/2024, the date 15/6/2024 is still ahead and gives a
        ' negative value, so the Else path returns 15/6/2023.
        If (CInt(DateDiff(DateInterval.Day, FechaANALISIS, Date.Now)) >= 0) Then
            fnUltimoAniversario = FechaANALISIS
        Else

            'Cuando la fecha de ingreso es el 29 de Febrero
            If mMes = 2 And mDia = 29 Then
                ' The same 29 February rule applies one year back. Hired 29/2/2016 and run on
                ' 10/1/2023: 28/2/2023 is still ahead and 2022 is not a leap year, so 28/2/2022 is
                ' returned. Run on 10/1/2025, the result is 29/2/2024.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then

                    mFechaUltimoAniversario = (mDia - 1) & "/" & mMes & "/" & (Date.Now.Year - 1)

                    GoTo salta2
                End If
            End If

            mFechaUltimoAniversario = mDia & "/" & mMes & "/" & (Date.Now.Year - 1)
salta2:
            fnUltimoAniversario = Date.ParseExact(mFechaUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

    End Function

    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception that reaches this handler is shown and then passed on to the caller. This
        ' differs from the helper routines, which only show theirs and return.
        Try
            '--------------------------------------------------------------------
            '   C   A   L   C   U   L   O        P   A   R   A  T R A B A J A D O
            '--------------------------------------------------------------------
            If (mTRABAJADOR.CalcularNomina) Then
                ' Day-count concepts are filled first, so they are already in the collection when
                ' p_01_Sueldo and all later steps run.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_RETA_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Everything up to here runs in any mode. The block that follows runs only when
                ' Modo_Operacion starts with A; otherwise the run goes straight from salary to the
                ' totals and tax.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'Si está en 0¿modo de PRENOMINA no entra calculo de Incidencias ni Impuestos
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Only a period whose trimmed Categoria is exactly SEMANAL gets
                    ' p_02_SeptimoDia, and the comparison is case-sensitive.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  'CUARTOS EXTRAS
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   ' PAGOS RETROACTIVOS
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                 ' TURNOS DOBLES PENDIENTES
                    Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            ' Incapacidades pagadas DIASxPAGAR
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '--------------------------------------------------------------------------------
                    '   PERCEPCIONES
                    '--------------------------------------------------------------------------------
                End If

                ' First totals pass, taken before any deduction is set up. EXEN and the PGR
                ' buckets therefore reflect the perceptions as they stand now, ahead of the tax
                ' routines below.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'Variable para c_EXEN_EXENTOS_NOMINA_
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      'Variable para la Clave=PGR1/PGR2/PGR3 TOTAL
                '----------------------------------------------------------------------------
                '   ?campo GRAVADO POR PERCEPCION Y EL EXENTO SE HAN LLENADO ANTERIORMENTE
                '----------------------------------------------------------------------------
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                '----------------------------------------------------------------------------
                '    CALCULO DEL ISPT
                '----------------------------------------------------------------------------
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' A trimmed Tabla_Ispt of "99" selects d_51_ISPT_, which also receives
                    ' mANUALES. Any other value uses d_51_ISPT_SegunTabla.
                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The Reglamento 86 and 79 steps and the credit adjustment run in both modes,
                ' after whichever tax routine was chosen.
                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' IMSS, the remaining deductions and the provisions run only in mode A, and
                    ' only after the tax steps above.
                    Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' VALES DE DESPENSA
                    Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               ' PENSION ALIMENTICIA
                    Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  ' CREDITOS PENDIENTES DE PAGO
                    Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 ' CREDITO DE AJUSTE
                    '           ÈÈÈÈ CÁLCULO DEL INFONAVIT EN LOS NUEVOS CALCULOS ÈÈÈÈÈÈ
                    Call d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   ' ANTICIPOS DE SUELDO
                    Call d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '-------------------------------------------------------------------------------
                    '    ASIGNA VALORES EN CONCEPTOS TOTALIZABLES
                    '-------------------------------------------------------------------------------
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-------------------------------------------------------------------------------
                    '    PROVISIONES
                    '-------------------------------------------------------------------------------
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' PERC is computed a second time so the totals reflect the collection after the
                ' deductions and provisions have run. DEDU, CHEQ and TOTA then follow in that
                ' order.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   DEDUCCIONES
                '--------------------------------------------------------------------------------
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   CHEQUES
                '--------------------------------------------------------------------------------
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   EFECTIVO
                '--------------------------------------------------------------------------------
                Call c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   REDONDEO
                '--------------------------------------------------------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Rounding and the payroll tax run last and only in mode A, so 2%SN is
                    ' computed from the perception Totals as they stand at the end of the run.
                    Call d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '----------------------------------------------------------------------------
                    '   IMPUESTOS SOBRE LA NOMINA
                    '----------------------------------------------------------------------------
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Else
                ' A worker with CalcularNomina off skips every calculation. Only day counts are
                ' copied and one of CHEQ or TOTA is cleared.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            '--------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_TELBEREN.ProcesarCalculo : " & ex.Message)
            ' Throw without an argument passes on the same exception with its original stack
            ' trace.
            Throw
        End Try
    End Sub

    'PROCESAR AGUINALDO
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Year-end bonus run, a shorter chain than ProcesarCalculoNomina. It has no day counts, no
        ' fnAplicaSaldoSyDeducciones, no rounding and no Modo_Operacion check, so
        ' c_DOS_POR_CIENTO_SN_ always runs for a calculated worker here.
        Try
            '--------------------------------------------------------------------
            '   C   A   L   C   U   L   O        P   A   R   A  T R A B A J A D O
            '--------------------------------------------------------------------
            If (mTRABAJADOR.CalcularNomina) Then
                '--------------------------------------------------------------------------------
                '   PERCEPCIONES
                '--------------------------------------------------------------------------------
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Totals are taken right after p_30_AGUINALDO_, ahead of the Reglamento 86 step
                ' and the annual tax adjustment.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'Variable para c_EXEN_EXENTOS_NOMINA_
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                      'Variable para la Clave=PGR1/PGR2/PGR3 TOTAL
                '----------------------------------------------------------------------------
                '   ?campo GRAVADO POR PERCEPCION Y EL EXENTO SE HAN LLENADO ANTERIORMENTE
                '----------------------------------------------------------------------------
                '----------------------------------------------------------------------------
                '    CALCULO DEL ISPT
                '----------------------------------------------------------------------------
                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax is handled here by d_51D_AjusteAnualIspt alone; neither d_51_ISPT_ routine
                ' is called in this run.
                Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   PERCEPCIONES
                '--------------------------------------------------------------------------------
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   DEDUCCIONES
                '--------------------------------------------------------------------------------
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   CHEQUES
                '--------------------------------------------------------------------------------
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------------------------
                '   EFECTIVO
                '--------------------------------------------------------------------------------
                Call c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '----------------------------------------------------------------------------
                '   IMPUESTOS SOBRE LA NOMINA
                '----------------------------------------------------------------------------
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' As in the payroll run, a worker with CalcularNomina off only gets day counts
                ' copied and one of CHEQ or TOTA cleared.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            '--------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_TELBEREN.ProcesarCalculoAguinaldo : " & ex.Message)
            ' Rethrows the same exception after showing it, keeping the original stack trace.
            Throw
        End Try
    End Sub
End Class
