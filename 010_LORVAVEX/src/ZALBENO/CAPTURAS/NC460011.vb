' Generates payroll calendars for the period and year supplied through the public properties,
' shows them in a read-only grid, and lets the user save them or export them to Excel. Load builds
' the grid's column styles and then starts two threads: ThreadTask nudges a progress bar once a
' second, while CreaCalendarios copies the properties into the shared CLS_CALENDARIOS instance and
' generates the table. CreaCalendarios hands binding and progress updates back to the UI thread.
' When generation ends it aborts the progress thread and fills the bar. Aplicar reuses the same
' instance to insert the calendars, and closing the form aborts any threads still running.
Option Strict Off
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.escuelap
Imports System.Timers
Imports System.Threading

Namespace ZALBENO.CAPTURAS
Public Class NC460011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Written by the CreaCalendarios thread and read on the UI thread by DataBindToDataGrid, which
    ''' runs only after the table has been assigned.
    ''' </summary>
    Private dtCALENDARIOS As DataTable
    ''' <summary>
    ''' Created in Load before either thread starts, and shared by generation and
    ''' btnAplicar_Click_1, so the insert works on the same object that produced the grid.
    ''' </summary>
    Private mPERIODO As CLS_CALENDARIOS
    Private _tiponomina As Integer
    Private _fechainicial As DateTime
    Private _fechafinal As DateTime
    Private _dias As Integer
    Private _ejercicio As Integer
    Private _Perespecial1 As String
    Private _Perespecial2 As String
    Private timerDelegate As New TimerCallback(AddressOf TimerProgragessFake)
    ''' <summary>
    ''' Disposed in the Closing handler only when it has been assigned.
    ''' </summary>
    Private tmr As System.Threading.Timer
    ''' <summary>
    ''' This foreground thread loops forever, so it must be aborted, either by CreaCalendarios or by
    ''' Closing, before the process can exit.
    ''' </summary>
    Private trdProgress As System.Threading.Thread
    Private trdCalendarios As System.Threading.Thread
    ''' <summary>
    ''' Cached delegate that CreaCalendarios passes to BeginInvoke so the grid is bound on the UI
    ''' thread.
    ''' </summary>
    Private CallDataBindToDataGrid As New MethodInvoker(AddressOf DataBindToDataGrid)

    Private _Categoria As String
    Private _usuario As String
    Private _CveEmpresa As String
    Private _AplicaSepD As Boolean
    Private _AplicaMesN As Boolean

    ''' <summary>
    ''' These properties are inputs the caller must set before the form loads. Load starts
    ''' generation at once, so later changes are not seen by CreaCalendarios, although
    ''' btnAplicar_Click_1 reads several of them again.
    ''' </summary>
    Property AplicaMesN() As Boolean
        Get
            Return _AplicaMesN
        End Get
        Set(ByVal Value As Boolean)
            _AplicaMesN = Value
        End Set
    End Property

    Property AplicaSepD() As Boolean
        Get
            Return _AplicaSepD
        End Get
        Set(ByVal Value As Boolean)
            _AplicaSepD = Value
        End Set
    End Property
    Property Perespecial1() As String
        Get
            Return _Perespecial1
        End Get
        Set(ByVal Value As String)
            _Perespecial1 = Value
        End Set
    End Property
    Property Perespecial2() As String
        Get
            Return _Perespecial2
        End Get
        Set(ByVal Value As String)
            _Perespecial2 = Value
        End Set
    End Property

    Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Property Categoria() As String
        Get
            Return _Categoria
        End Get
        Set(ByVal Value As String)
            _Categoria = Value
        End Set
    End Property

    Property fechainicial() As DateTime
        Get
            Return _fechainicial
        End Get
        Set(ByVal Value As DateTime)
            _fechainicial = Value
        End Set
    End Property

    Property fechafinal() As DateTime
        Get
            Return _fechafinal
        End Get
        Set(ByVal Value As DateTime)
            _fechafinal = Value
        End Set
    End Property

    Property dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal Value As Integer)
            _dias = Value
        End Set
    End Property

    Property ejercicio() As Integer
        Get
            Return _ejercicio
        End Get
        Set(ByVal Value As Integer)
            _ejercicio = Value
        End Set
    End Property

    Property tiponomina() As Integer
        Get
            Return _tiponomina
        End Get
        Set(ByVal Value As Integer)
            _tiponomina = Value
        End Set
    End Property

    Private Sub NC460011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must exist before trdCalendarios starts, because CreaCalendarios writes to it straight
        ' away.
        mPERIODO = New CLS_CALENDARIOS
        ' The form is shown and pending messages are pumped so the window and its progress panel
        ' are painted before the threads begin.
        Me.Show()
        Application.DoEvents()
        ' Column styles are added before any data is bound, so the grid shows only the mapped
        ' columns.
        SetTableStyle_()

        trdProgress = New System.Threading.Thread(AddressOf ThreadTask)

        With trdProgress
            .IsBackground = False
            .Name = "FakeProgresss"
            .Start()
        End With

        trdCalendarios = New System.Threading.Thread(AddressOf CreaCalendarios)

        With trdCalendarios
            .IsBackground = True
            .Name = "Calendarios"
            .Start()
        End With
    End Sub

    Private Sub NC510011_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not tmr Is Nothing Then tmr.Dispose()
        ' Aborting the threads stops generation and the endless progress loop. A
        ' ThreadAbortException in CreaCalendarios is filtered out, so closing mid-run shows no
        ' message.
        If Not trdProgress Is Nothing Then trdProgress.Abort()
        If Not trdCalendarios Is Nothing Then trdCalendarios.Abort()
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Forces the current cell back to column 0 and highlights the whole row, so the grid
        ' behaves as a row selector rather than a cell editor.
        Dim oDgCell As New DataGridCell
        oDgCell.RowNumber = dgDatos.CurrentRowIndex
        oDgCell.ColumnNumber = 0
        dgDatos.CurrentCell = oDgCell
        dgDatos.Select(oDgCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Fake progress: it adds 1 each second and has no end condition. For example, with a Maximum
    ''' of 100 and a Value of 100, nTotal would be 101, so it is pulled back to 70 and the bar keeps
    ''' moving instead of sitting full.
    ''' </summary>
    Private Sub ThreadTask()
        Dim oRandom As New Random()

        Dim nInt As Integer
        Dim nTotal As Integer

        nInt = 1
        Do
            nTotal = Me.proBar.Value + nInt

            If nTotal > Me.proBar.Maximum Then
                nTotal = Me.proBar.Maximum - 30
            End If
            ' BeginInvoke queues the update on the UI thread without waiting, so this thread is
            ' not blocked by the form.
            Me.BeginInvoke(New FijaProgresoDelegate(AddressOf FijaProgreso), New Object() {nTotal})
            Application.DoEvents()

            Thread.Sleep(1000)

        Loop
    End Sub

    Private Delegate Sub FijaProgresoDelegate(ByVal nValor As Integer)

    Private Sub FijaProgreso(ByVal nValor As Integer)
        proBar.Value = nValor
    End Sub

    Private Sub TimerProgragessFake(ByVal State As Object)
        ' Stops at Maximum so the increment never pushes Value past its allowed range.
        If proBar.Value >= proBar.Maximum Then Exit Sub

        proBar.Value += 1
        Application.DoEvents()
    End Sub

    Private Sub CreaCalendarios()

        ' Set to "SI" or "NO" and passed to CLS_CALENDARIOS as IsBisiesto. A year that fails to
        ' parse, such as 0, also ends up as "NO".
        Dim Bisiesto As String

        Try
            ' Feb 29 exists only in leap years, so the parse succeeds for 2024 ("SI") and throws
            ' for 2023 ("NO"). The string is in day/month order, so it is parsed with that exact
            ' format.
            Dim dt As DateTime = DateTime.ParseExact("29/02/" & _ejercicio.ToString.Trim, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Bisiesto = "SI"
        Catch ex As System.Exception
            Bisiesto = "NO"
        End Try

        Try
            ' Every input is copied here, on the worker thread, right before generation; the
            ' values are those the caller set before Load.
            With mPERIODO
                .tipo_nomina = _tiponomina
                .FechaInicial = _fechainicial
                .FechaFinal = _fechafinal
                .Dias = _dias
                .ejercicio = _ejercicio
                .Categoria = _Categoria
                .usuario = _usuario
                .IsBisiesto = Bisiesto
                .ESPECIAL_1 = _Perespecial1
                .ESPECIAL_2 = _Perespecial2
                .AplicaSepD = _AplicaSepD
                .AplicaMesN = _AplicaMesN
            End With

            dtCALENDARIOS = mPERIODO.GenerarCalendariosNomina()

            ' Stops the grid from offering a blank row for adding new calendars.
            dtCALENDARIOS.DefaultView.AllowNew = False

            ' Binding has to run on the UI thread. Because BeginInvoke returns at once, the bar
            ' may reach Maximum before the grid is actually bound.
            Me.BeginInvoke(CallDataBindToDataGrid)

            ' The fake thread is aborted first so it cannot overwrite the full bar that is set
            ' next.
            trdProgress.Abort()

            ' Invoke waits until the bar shows Maximum; the 300 ms pause then keeps the full bar
            ' visible before pnlTimer is sent behind the other controls.
            Me.Invoke(New FijaProgresoDelegate(AddressOf FijaProgreso), New Object() {proBar.Maximum})
            Application.DoEvents()

            Thread.Sleep(300)

            Me.Invoke(New MethodInvoker(AddressOf pnlTimer.SendToBack))


        Catch ex As System.Exception When Not TypeOf ex Is ThreadAbortException
            ' ThreadAbortException is excluded so that aborting from Closing does not pop up an
            ' error. Any other failure, including one from GenerarCalendariosNomina, is reported
            ' and leaves the progress panel in place.
            MessageBox.Show("CreaCalendarios : " & ex.Message)
        End Try
    End Sub

    Public Sub DataBindToDataGrid()
        ' Runs only through CallDataBindToDataGrid once dtCALENDARIOS is set. The first row is
        ' selected only when the view has rows, since selecting row 0 of an empty view would fail.
        dgDatos.DataSource = dtCALENDARIOS

        If dtCALENDARIOS.DefaultView.Count > 0 Then dgDatos.Select(0)
    End Sub

    Private Sub SetTableStyle_()

        Dim oDgCol As New DataGridTextBoxColumn

        Try
            ' Each MappingName must match a column name in the table returned by
            ' GenerarCalendariosNomina; a style whose name matches nothing is simply not shown.
            With tsCalendario

                ' Tipo de Nomina
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "TIPO_NOMINA"
                oDgCol.HeaderText = "TipoNom"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.Width = 80
                oDgCol.NullText = ""
                .GridColumnStyles.Add(oDgCol)

                ' Descripcion
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "DESCRIPCION"
                oDgCol.HeaderText = "Descripcion"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.Width = 150
                oDgCol.NullText = ""
                .GridColumnStyles.Add(oDgCol)

                ' Año de Nomina
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "AÑO_NOMINA"
                oDgCol.HeaderText = "AñoNom"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.Width = 100
                oDgCol.NullText = ""
                .GridColumnStyles.Add(oDgCol)

                ' Fecha Inicio Periodo
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "FI_PERIODOACTUAL"
                oDgCol.HeaderText = "Fecha Inicio Periodo"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 100
                ' Dates are displayed day/month/year, the same order used for the leap-year parse.
                oDgCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(oDgCol)

                ' Fecha Fin Periodo
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "FF_PERIODOACTUAL"
                oDgCol.HeaderText = "Fecha Fin Periodo"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.Width = 100
                oDgCol.NullText = ""
                oDgCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(oDgCol)

                ' Mes_Nom
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "MES_NOM"
                oDgCol.HeaderText = "MesNom"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                ' Cve_PeriodoActual
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "CVE_PERIODOACTUAL"
                oDgCol.HeaderText = "CLAVE_PERIODO"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                ' Total_p_mes
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "TOTAL_P_MES"
                oDgCol.HeaderText = "PeriodosxMes"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                ' Fin_Periodo
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "FIN_PERIODO"
                oDgCol.HeaderText = "FinDePeriodo"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                ' Dias_Periodo
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "DIAS_PERIODO"
                oDgCol.HeaderText = "DiasxPeriodo"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                ' Procesado
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "PROCESADO"
                oDgCol.HeaderText = "Procesado"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 80
                .GridColumnStyles.Add(oDgCol)

                'tipo_periodo
                oDgCol = New DataGridTextBoxColumn
                oDgCol.MappingName = "tipo_periodo"
                oDgCol.HeaderText = "Tipo Periodo"
                oDgCol.Alignment = HorizontalAlignment.Center
                oDgCol.NullText = ""
                oDgCol.Width = 120
                .GridColumnStyles.Add(oDgCol)

                ' Read-only, because the grid only previews what btnAplicar_Click_1 will insert.
                .ReadOnly = True

                'Finalmente se quitan los encabezados de fila a la izquierda.
                .RowHeadersVisible = False

            End With
        Catch ex As System.Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Setting DialogResult lets a caller using ShowDialog tell a cancel apart from other
        ' outcomes.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnAplicar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAplicar.Click
        Try

            With mPERIODO
                .tipo_nomina = _tiponomina
                .FechaInicial = _fechainicial
                .FechaFinal = _fechafinal
                .Dias = _dias
                .usuario = _usuario
                ' CveEmpresa is set only here, not during generation. If the caller never set it,
                ' Trim throws, and the catch below reports the error.
                .CveEmpresa = _CveEmpresa.Trim
            End With

            ' Inserts the calendars held by mPERIODO; any failure lands in the catch below and
            ' leaves the button enabled.
            mPERIODO.InsertCalendariosNomina()

            MessageBox.Show("Calendarios de Nomina Guardados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            ' Disabled after a successful save so the same calendars cannot be inserted twice from
            ' this form.
            btnAplicar.Enabled = False

        Catch ex As System.Exception
            MessageBox.Show("btnAplicar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Exports whatever dgDatos currently shows, so before binding the export has no calendar
        ' rows.
        ExportaDataGridToExcel(dgDatos)
    End Sub
End Class
End Namespace
