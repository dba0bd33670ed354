' Dialog that calculates a table of worker rows for one clave and company on a chosen date, shows
' it in a read-only grid, and lets the user export it to Excel or apply it. The caller must set
' usuario, clave and cveempresa (and Descripcion for the caption) before showing the form, because
' Calcular and Afectar trim them. Load resets the state, and Calcular has to run before Afectar or
' Excel, since only a calculation that returns rows enables those buttons. After the form closes,
' CalculoAplicado tells the caller whether an apply happened or the calculation came back empty.
Imports ConsoftPresentation
Imports ESPIRIT.ESPIRIT_BI
Namespace ESPIRIT.CAPTURAS
Public Class NC530014

#Region "Variable para uso interno y las propiedades"

    Private _usuario As String
    Private _clave As String
    Private _cveempresa As String
    Private _Descripcion As String
    ''' <summary>
    ''' Set to False on Load and to True either after a successful Afectar or when a calculation
    ''' returns no rows, so it means "nothing left to apply" rather than only "applied".
    ''' </summary>
    Private _CalculoAplicado As Boolean
    ''' <summary>
    ''' Holds the result of the last Calcular. DataBindToDataGrid and the grid both read it, so it
    ''' is Nothing until the first calculation.
    ''' </summary>
    Private dtINTEGRADOS As DataTable

    ''' <summary>
    ''' A MethodInvoker lets DataBindToDataGrid be handed to Control.Invoke or BeginInvoke so the
    ''' binding runs on the UI thread.
    ''' </summary>
    Private CallDataBindToDataGrid As New System.Windows.Forms.MethodInvoker(AddressOf DataBindToDataGrid)

    Public Property cveempresa() As String
        Get
            cveempresa = _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property


    Public Property usuario() As String
        Get
            usuario = _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property clave() As String
        Get
            clave = _clave
        End Get
        Set(ByVal Value As String)
            _clave = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Descripcion = _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property


    Public Property CalculoAplicado() As Boolean
        Get
            CalculoAplicado = _CalculoAplicado
        End Get
        Set(ByVal Value As Boolean)
            _CalculoAplicado = Value
        End Set
    End Property
#End Region


    Private Sub NC530014_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TextBox1.Text = _clave + " - " + _Descripcion
        ' The Date part removes the time of day, so the default apply date is today at midnight.
        dtpFechaAplicar.Value = Date.Now.Date
        _CalculoAplicado = False
        ' Afectar and Excel stay off until a calculation yields rows.
        btnAfectar.Enabled = False
        btnExcel.Enabled = False

        Call SetTableStyle_()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        ' Trim throws if any of these properties was left as Nothing by the caller.
        dtINTEGRADOS = CLS_CATALOGOS.CalculaIntegrados(_clave.Trim(), dtpFechaAplicar.Value, _usuario.Trim(), _cveempresa.Trim())
        ' Without this, the DataGrid would show an empty new-row line at the bottom of the
        ' results.
        dtINTEGRADOS.DefaultView.AllowNew = False

        dgDatos.DataSource = dtINTEGRADOS

        If dtINTEGRADOS.DefaultView.Count > 0 Then
            dgDatos.Select(0)
            btnAfectar.Enabled = True
            btnExcel.Enabled = True
        Else
            btnAfectar.Enabled = False
            btnExcel.Enabled = False
            ' An empty result is treated as already applied, so the caller sees True even though
            ' Afectar never ran.
            _CalculoAplicado = True
        End If

    End Sub

    ''' <summary>
    ''' Builds nine column styles whose MappingName must match the column names of the calculated
    ''' table. When this style is applied, only these columns appear, in this order, and no cell can
    ''' be edited.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim col As New System.Windows.Forms.DataGridTextBoxColumn()

        Try
            With Me.DataGridTableStyle1

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "clave_trabajador"
                col.HeaderText = "Clave"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "nombre"
                col.HeaderText = "Nombre"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 265
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "ingreso"
                col.HeaderText = "Ingreso"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 60
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "antiguedad"
                col.HeaderText = "Antig."
                col.Alignment = HorizontalAlignment.Left
                ' Shows DBNull seniority values as blank instead of the grid's default null text.
                col.NullText = ""
                col.Width = 50
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "factor"
                col.HeaderText = "Factor"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 50
                .GridColumnStyles.Add(col)

                'sdiario,svariable,sintegrado

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "sdiario"
                col.HeaderText = "Diario"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "svariable"
                col.HeaderText = "Variable"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "sintegrado"
                col.HeaderText = "Integrado"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 70
                .GridColumnStyles.Add(col)

                col = New System.Windows.Forms.DataGridTextBoxColumn()
                col.MappingName = "sintegrado_n"
                col.HeaderText = "Integrado Nuevo"
                col.Alignment = HorizontalAlignment.Left
                col.Width = 100
                .GridColumnStyles.Add(col)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pins the current cell to column 0 of whatever row was entered and highlights that whole row.
    ''' For example, clicking row 4, column 6 leaves row 4 selected with its first cell current.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgDatos.CurrentCellChanged
        Dim grdCellX As DataGridCell
        grdCellX.RowNumber = dgDatos.CurrentRowIndex
        grdCellX.ColumnNumber = 0
        dgDatos.CurrentCell = grdCellX
        dgDatos.Select(grdCellX.RowNumber)
    End Sub

    ''' <summary>
    ''' Repeats the binding part of Calcular without touching the buttons. It needs dtINTEGRADOS set
    ''' first, or the Count check fails.
    ''' </summary>
    Public Sub DataBindToDataGrid()
        dgDatos.DataSource = dtINTEGRADOS

        If dtINTEGRADOS.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub btnAfectar_Click(sender As Object, e As EventArgs) Handles btnAfectar.Click
        ' Only the user and company are passed; the clave and date of the grid are not. The button
        ' is enabled only after a calculation that returned rows.
        CLS_CATALOGOS.AfectaIntegrados(_usuario.Trim(), _cveempresa.Trim())

        MessageBox.Show("Afectacion realiza satistactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Disabling the button blocks a second apply until another Calcular with rows turns it
        ' back on.
        btnAfectar.Enabled = False
        _CalculoAplicado = True
    End Sub

End Class
End Namespace
