' Computes deduction and day-count payroll concepts for one worker and one period by writing
' results into the shared concept collection. Each method first checks whether its concept was
' captured by hand and, if so, copies Cap1 into Total. Otherwise the two tax methods derive an
' amount with CLS_IMPUESTOS. The day methods count matching rows in the global tables gdtFALTAS,
' gdtAUSENTISMOSc or gdtINCAPACIDADES, using settings from gPARAMS02. The methods return no value,
' so callers see results only through the concepts, and d_51x_REGLAMENTO_86_PTU_ and
' d_51xx_REGLAMENTO_79_ need the totals they read to be filled in beforehand.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports LORVAVEX.ESPIRIT.MOD_USUARIO
Imports LORVAVEX.ESPIRIT.MODULO_SEGURIDAD
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_IMPUESTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Only acts when concept "84" was captured: Total takes the captured Cap1, and otherwise Total
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            ' Every method in this class catches its own exception, shows the message prefixed
            ' with the method name, and goes on, so a failing concept leaves its Total partly or
            ' wholly unset instead of stopping the run.
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as the other single-concept methods, applied to concept "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule applied to concept "86"; nothing is computed when it is not captured.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "51B" with a tax amount for concepts "08A", "31" and "31A" when their
    ''' Reglamento is 86. Each amount is spread into a monthly slice, the extra tax on that slice is
    ''' found, and that marginal rate is applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TXinf, VTF, SBCOT, TFNP, DNT, YYY, TXRE, ISRPP As Double
        Dim CX As CLS_COLLECTION_CONCEPTOS
        Dim IMCXT As New CLS_IMPUESTOS
        Dim IMCXTT As New CLS_IMPUESTOS
        Dim imPTU As New CLS_IMPUESTOS
        Try
            CX = mCONCEPTOS
            Dim diasMes As Integer
            diasMes = Date.DaysInMonth(VB.DateAndTime.Year(mPERIODO.FechaInicial), VB.DateAndTime.Month(mPERIODO.FechaInicial))
            ' The monthly base is always the daily wage times 30, whatever the month length; for
            ' example, a SueldoDiario of 500 gives SBCOT = 15000.
            SBCOT = mTRABAJADOR.SueldoDiario * 30
            TXinf = 0
            TXRE = 0
            ' Tax on the base alone; IMCXT.ISPT is read later as the reference that each concept's
            ' tax is compared against.
            IMCXT.CalculoReglamento113SinSubsEmp_(SBCOT)
            ' A captured 51B overrides the whole calculation below.
            If CX.Item("51B").Capturado Then
                CX.Item("51B").Total = CX.Item("51B").Cap1
            Else
                ' Concept 08A feeds TXRE, while 31 and 31A add into TXinf; the two are summed at
                ' the end.
                If CX.Item("08A").Reglamento = 86 Then
                    TFNP = CX.Item("08A").Total
                    ' Example: TFNP = 3650 gives VTF = 3650 / 365 * 30.4 = 304, so YYY = 15000 +
                    ' 304 = 15304.
                    VTF = TFNP / 365 * 30.4
                    YYY = SBCOT + VTF
                    ' The same IMCXTT instance is reused for all three concepts, so its ISPT must
                    ' be read right after each calculation, before the next call replaces it.
                    IMCXTT.CalculoReglamento113SinSubsEmp_(YYY)
                    ' DNT is the extra tax caused by adding VTF to the base: tax(15304) minus
                    ' tax(15000) in the running example.
                    DNT = IMCXTT.ISPT - IMCXT.ISPT
                    ' The VTF <> 0 guard skips the division when the concept total is zero, and
                    ' the contribution is then zero.
                    If VTF <> 0 Then
                        ' ISRPP is the marginal rate on the slice; TXRE = TFNP * ISRPP then scales
                        ' it back to the full amount, e.g. 3650 * DNT / 304.
                        ISRPP = DNT / VTF
                        TXRE = TFNP * ISRPP
                    Else
                        TXRE = 0
                    End If
                Else
                    TXRE = 0
                End If
                If CX.Item("31").Reglamento = 86 Then
                    ' The taxable part of 31 is its Total minus the Total of EX31, so EX31 must be
                    ' computed before this method runs.
                    TFNP = CX.Item("31").Total - CX.Item("EX31").Total
                    VTF = TFNP / 365 * 30.4
                    YYY = SBCOT + VTF
                    IMCXTT.CalculoReglamento113SinSubsEmp_(YYY)
                    DNT = IMCXTT.ISPT - IMCXT.ISPT
                    If VTF <> 0 Then
                        ISRPP = DNT / VTF
                        TXinf = TXinf + (TFNP * ISRPP)
                    Else
                        TXinf = TXinf + 0
                    End If
                Else
                    TXinf = TXinf + 0
                End If
                ' Same slice-and-rate procedure as for 31, without any subtraction, added on top
                ' of the TXinf amount from 31.
                If CX.Item("31A").Reglamento = 86 Then
                    TFNP = CX.Item("31A").Total
                    VTF = TFNP / 365 * 30.4
                    YYY = SBCOT + VTF
                    IMCXTT.CalculoReglamento113SinSubsEmp_(YYY)
                    DNT = IMCXTT.ISPT - IMCXT.ISPT
                    If VTF <> 0 Then
                        ISRPP = DNT / VTF
                        TXinf = TXinf + (TFNP * ISRPP)
                    Else
                        TXinf = TXinf + 0
                    End If
                Else
                    TXinf = TXinf + 0
                End If
                ' Both accumulators feed one Total; a negative DNT could make the sum negative,
                ' which the next line floors at zero.
                CX.Item("51B").Total = TXinf + TXRE
                If CX.Item("51B").Total < 0 Then CX.Item("51B").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept "51C" by applying the worker's effective tax rate on a month's wage to the
    ''' total of concept "PGR3". The mSALDOS argument is not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim diasMes As Integer
        Dim SBCOt As Double
        Dim Pppp As Double = 0
        Dim YYY As Double
        Dim IMCXT As New CLS_IMPUESTOS
        Try
            Dim C51G As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            If C51G.Capturado Then
                C51G.Total = C51G.Cap1
            Else
                ' Unlike the 86 method, the base here uses the real number of days in the month
                ' where the period starts, from Date.DaysInMonth.
                diasMes = Date.DaysInMonth(VB.DateAndTime.Year(mPERIODO.FechaInicial), VB.DateAndTime.Month(mPERIODO.FechaInicial))
                ' Example: SueldoDiario 400 in a 31-day month gives SBCOt = 12400.
                SBCOt = mTRABAJADOR.SueldoDiario * diasMes
                IMCXT.CalculoReglamento113_(SBCOt)
                ' Pppp is the average rate, ISPT divided by the base, not a marginal rate.
                Pppp = IMCXT.ISPT / SBCOt
                ' PGR3 must already hold its Total; e.g. a PGR3 Total of 2000 with Pppp = 0.1
                ' gives 200.
                YYY = mCONCEPTOS.Item("PGR3").Total * Pppp
                C51G.Total = YYY
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: DAGU gets a Total only when captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: DPTU gets a Total only when captured.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'F' rows for the worker in gdtFALTAS within the period window and stores the
    ''' count in both Cap1 and Total of DIASF. It is Overridable, like the other day methods below,
    ''' so a subclass can replace the counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASF").Capturado Then
                X.Item("DIASF").Total = X.Item("DIASF").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", nothing is counted and DIASF
                ' keeps its previous values.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    ' TipoCorteAusentismo "A" selects the cut-off dates of the period; any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    ' If FechaUltimoMov falls inside the window, counting starts on that date, so
                    ' rows earlier in the window are excluded; a date outside the window leaves
                    ' the start unchanged.
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    ' The filter matches the trimmed worker key, the date range and the type, with
                    ' dates written into the expression text as dd/MM/yyyy.
                    str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                        & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='F')"
                    ' The count is the number of matching rows, so two rows on the same date count
                    ' as two days.
                    RE = gdtFALTAS.Select(str_Filtro).Length
                    ' The first character of the period category decides the cap: category "S"
                    ' limits the count to 7, so 9 matching rows give 7.
                    If Mid(P.Categoria, 1, 1) = "S" And RE > 7 Then RE = 7
                    ' Cap1 is overwritten with the computed count, so after this call Cap1 and
                    ' Total agree.
                    X.Item("DIASF").Cap1 = RE
                    X.Item("DIASF").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'PP' rows in gdtAUSENTISMOSc into DPXP. Unlike the other day methods it does not
    ''' check PagoVigencia and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DPXP").Capturado Then
                X.Item("DPXP").Total = X.Item("DPXP").Cap1
            Else
                Dim str_Filtro As String
                Dim dtp_FechaI As Date
                Dim dtp_FechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtp_FechaI = P.FechaCorteInicial
                    dtp_FechaF = P.FechaCorteFinal
                Else 'DP
                    dtp_FechaI = P.FechaInicial
                    dtp_FechaF = P.FechaFinal
                End If
                If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                    dtp_FechaI = TR.FechaUltimoMov
                End If
                str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                    & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                    & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                    & " and " & "(tipo ='PP')"
                ' The source here is gdtAUSENTISMOSc, while the filter uses the same column names
                ' as the gdtFALTAS queries.
                RE = gdtAUSENTISMOSc.Select(str_Filtro).Length
                X.Item("DPXP").Cap1 = RE
                X.Item("DPXP").Total = RE
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity rows of type 'I' with clasificacion 'E' in gdtINCAPACIDADES into DINCAP.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DINCAP").Capturado Then
                X.Item("DINCAP").Total = X.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    ' Incapacity methods choose their window with TipoCorteIncapacidades rather
                    ' than TipoCorteAusentismo, so the two kinds of absence can use different
                    ' cut-offs.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of the cve146
                    ' and fha194 columns used for gdtFALTAS.
                    str_Filtro = "(CLAVE_TRABAJADOR='" & TR.Clave.Trim & "')" _
                                        & " and " & "(FECHA>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and FECHA<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='I') and (clasificacion = 'E')"
                    RE = gdtINCAPACIDADES.Select(str_Filtro).Length
                    ' The "S" cap of 7 comes first; the "Q" cap cannot also apply because the
                    ' first character differs.
                    If Mid(P.Categoria, 1, 1) = "S" And RE > 7 Then RE = 7
                    ' The 15 cap needs all of: category starting with "Q", CategoriaFactor "C" and
                    ' PagoConfianza true; e.g. 18 rows become 15, and with PagoConfianza false
                    ' they stay 18.
                    If Mid(P.Categoria, 1, 1) = "Q" And TR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And RE > 15 Then RE = 15
                    X.Item("DINCAP").Cap1 = RE
                    X.Item("DINCAP").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as the DINCAP count but for clasificacion 'M', written into DIASM, with the same 7 and
    ''' 15 caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASM").Capturado Then
                X.Item("DIASM").Total = X.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(CLAVE_TRABAJADOR='" & TR.Clave.Trim & "')" _
                                        & " and " & "(FECHA>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and FECHA<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='I') and (clasificacion = 'M')"
                    ' The rows come from the same gdtINCAPACIDADES table as the other incapacity
                    ' methods; only the clasificacion letter in the filter differs.
                    RE = gdtINCAPACIDADES.Select(str_Filtro).Length
                    If Mid(P.Categoria, 1, 1) = "S" And RE > 7 Then RE = 7
                    If Mid(P.Categoria, 1, 1) = "Q" And TR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And RE > 15 Then RE = 15
                    X.Item("DIASM").Cap1 = RE
                    X.Item("DIASM").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same incapacity count for clasificacion 'T', written into DIAST, with the same window and
    ''' caps.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIAST").Capturado Then
                X.Item("DIAST").Total = X.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(CLAVE_TRABAJADOR='" & TR.Clave.Trim & "')" _
                                        & " and " & "(FECHA>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and FECHA<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='I') and (clasificacion = 'T')"
                    RE = gdtINCAPACIDADES.Select(str_Filtro).Length
                    If Mid(P.Categoria, 1, 1) = "S" And RE > 7 Then RE = 7
                    If Mid(P.Categoria, 1, 1) = "Q" And TR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And RE > 15 Then RE = 15
                    X.Item("DIAST").Cap1 = RE
                    X.Item("DIAST").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS into DIASO, using the absence cut-off setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASO").Capturado Then
                X.Item("DIASO").Total = X.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                        & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='O')"
                    RE = gdtFALTAS.Select(str_Filtro).Length
                    ' The cap here depends on the worker's payroll type, not the period category:
                    ' ClaveTipoNomina "1" limits the count to 6, e.g. 8 rows give 6.
                    If TR.ClaveTipoNomina.Trim = "1" And RE > 6 Then RE = 6
                    X.Item("DIASO").Cap1 = RE
                    X.Item("DIASO").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS into DIASP, with the ClaveTipoNomina "1" cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASP").Capturado Then
                X.Item("DIASP").Total = X.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                        & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='P')"
                    RE = gdtFALTAS.Select(str_Filtro).Length
                    If TR.ClaveTipoNomina.Trim = "1" And RE > 6 Then RE = 6
                    X.Item("DIASP").Cap1 = RE
                    X.Item("DIASP").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS into DIASR, with the same window rules and the cap of 6
    ''' for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASR").Capturado Then
                X.Item("DIASR").Total = X.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                        & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='R')"
                    RE = gdtFALTAS.Select(str_Filtro).Length
                    If TR.ClaveTipoNomina.Trim = "1" And RE > 6 Then RE = 6
                    X.Item("DIASR").Cap1 = RE
                    X.Item("DIASR").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'S' rows in gdtFALTAS into DIASS. When PagoVigencia is not "NO" and DIASS is not
    ''' captured, its Cap1 and Total are left untouched.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim RE As Integer = 0
            If X.Item("DIASS").Capturado Then
                X.Item("DIASS").Total = X.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim str_Filtro As String
                    Dim dtp_FechaI As Date
                    Dim dtp_FechaF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtp_FechaI = P.FechaCorteInicial
                        dtp_FechaF = P.FechaCorteFinal
                    Else 'DP
                        dtp_FechaI = P.FechaInicial
                        dtp_FechaF = P.FechaFinal
                    End If
                    If TR.FechaUltimoMov >= dtp_FechaI And TR.FechaUltimoMov <= dtp_FechaF Then
                        dtp_FechaI = TR.FechaUltimoMov
                    End If
                    str_Filtro = "(cve146='" & TR.Clave.Trim & "')" _
                                        & " and " & "(fha194>='" & Format(dtp_FechaI, "dd/MM/yyyy") & "'" _
                                        & " and fha194<='" & Format(dtp_FechaF, "dd/MM/yyyy") & "')" _
                                        & " and " & "(tipo ='S')"
                    ' Only the type letter separates this count from DIASO, DIASP and DIASR, so a
                    ' row's tipo decides which of these concepts it adds to.
                    RE = gdtFALTAS.Select(str_Filtro).Length
                    If TR.ClaveTipoNomina.Trim = "1" And RE > 6 Then RE = 6
                    X.Item("DIASS").Cap1 = RE
                    X.Item("DIASS").Total = RE
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

End Class
