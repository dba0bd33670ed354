' A Windows form that gathers the settings for generating payroll periods and passes them to the
' NC460011 form. The caller sets Categoria, TipoNomina, Descripcion, usuario, CveEmpresa and the
' two Aplica flags before showing it, because Load reads them to work out the period length and
' fill the labels. Picking a year resets both date pickers to that year's first and last day, and
' picking a period type sets the two special markers. Generar checks the quincenal day rules and
' the date order, then opens NC460011 modally with these values while this form is disabled.
Namespace ESPIRIT.CAPTURAS
Public Class NC450011
    Inherits System.Windows.Forms.Form

    Private mPERIODO As CLS_CALENDARIOS
    Private dsCATALOGOS As DataSet
    Private dtEXTRA As DataTable
    Private lContinua As Boolean = True
    Private _descripcion As String
    Private _tiponomina As String
    ''' <summary>
    ''' Kept as text. Load assigns whole numbers that become strings such as "15". It stays Nothing
    ''' when Categoria matches none of the five names Load checks.
    ''' </summary>
    Private _diasPeriodo As String
    Private _fecIni As Date
    Private _fecFin As Date
    Private _Categoria As String
    Private _usuario As String
    ''' <summary>
    ''' Pair of codes set by cmbTipoPeriodo_SelectedIndexChanged and passed to NC460011 as
    ''' Perespecial1 and Perespecial2.
    ''' </summary>
    Private _especial1 As String
    Private _especial2 As String
    Private _AplicaSepD As Boolean
    Private _AplicaMesN As Boolean
    Private _CveEmpresa As String

    Public Property AplicaMesN() As Boolean
        Get
            Return _AplicaMesN
        End Get
        Set(ByVal value As Boolean)
            _AplicaMesN = value
        End Set
    End Property
    Public Property AplicaSepD() As Boolean
        Get
            Return _AplicaSepD
        End Get
        Set(ByVal value As Boolean)
            _AplicaSepD = value
        End Set
    End Property
    Public Property CveEmpresa As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
    End Property
    Public Property usuario As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    Public Property Descripcion As String
        Get
            Return _descripcion
        End Get
        Set(ByVal value As String)
            _descripcion = value
        End Set
    End Property
    Public Property TipoNomina As String
        Get
            Return _tiponomina
        End Get
        Set(ByVal value As String)
            _tiponomina = value
        End Set
    End Property
    Public Property Categoria As String
        Get
            Return _Categoria
        End Get
        Set(ByVal value As String)
            _Categoria = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub NC450011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strCopyright As String
            Dim strVersion As String

            strCopyright = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim

            strVersion = "20.1.23.1843"
            Me.sbpMensaje.Text = strVersion.Trim

            ' Setting the index raises cmbTipoPeriodo_SelectedIndexChanged, so the special markers
            ' get values from the first listed type before Generar can read them, provided its
            ' text is one of the handled types.
            cmbTipoPeriodo.SelectedIndex = 0
            ' Selecting the current year inside CargaEjercicios also sets both date pickers
            ' through cmbEjercicio_SelectedIndexChanged.
            CargaEjercicios()
            ' Days per category: SEMANAL 6, DECENAL 10, CATORCENAL 14, QUINCENAL 15, MENSUAL 30.
            ' Any other category leaves the field unset.
            If _Categoria = "SEMANAL" Then
                _diasPeriodo = 6
            ElseIf _Categoria = "DECENAL" Then
                _diasPeriodo = 10
            ElseIf _Categoria = "CATORCENAL" Then
                _diasPeriodo = 14
            ElseIf _Categoria = "QUINCENAL" Then
                _diasPeriodo = 15
            ElseIf _Categoria = "MENSUAL" Then
                _diasPeriodo = 30
            End If
            txtTipoNomina.Text = _tiponomina
            Label6.Text = _descripcion
            lblDiasPeriodo.Text = _diasPeriodo.ToString

            ' Wired here, so the handler is attached once for each time the form loads.
            Me.SetValidDataEntryEvents()
        Catch ex As Exception
            MessageBox.Show("NC450011_Load : " + ex.Message)
        End Try
    End Sub
    Private Sub NC450011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order. The form sees the key before its
        ' controls only when KeyPreview is on.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Close only hides a form shown with ShowDialog, so the caller receives Cancel and still
        ' owns the instance. Other instances are disposed here.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Function validaDatos() As Boolean

        Return True
    End Function

#Region " CODIGO PARA VALIDAR LECTURAS VÍA TECLADO "
    Private Sub SetValidDataEntryEvents()
        AddHandler Me.txtTipoNomina.KeyPress, AddressOf ValidaNumerosEnteros
    End Sub

    Private Sub ValidaNumerosEnteros(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'evento keyPress para de los controles numericos enteros

        Dim oControl As TextBox 'Asigna el control en una variable

        oControl = CType(sender, TextBox)

        Try

            ' # De no ser un dato númerico
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If

        Catch Exce As Exception
            MessageBox.Show("ValidaNumerosEnteros : " + Exce.Message)
        End Try

    End Sub
#End Region

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerar.Click
        Try
            ' VB's And evaluates both sides, so validaFechas still runs, and may show its own
            ' warning, even after ValidaCampos has failed.
            If ValidaCampos() And validaFechas() Then
                ' Blocks input to this form while the child dialog is open. The Finally block
                ' enables it again after validation failure, an exception or the dialog closing.
                Me.Enabled = False
                Dim frmGeneraciondePeriodos As New NC460011
                frmGeneraciondePeriodos.tiponomina = txtTipoNomina.Text
                frmGeneraciondePeriodos.fechainicial = dtpFechaInicial.Value
                frmGeneraciondePeriodos.fechafinal = dtpFechaFinal.Value
                ' If _diasPeriodo was never set, Trim throws here, and the Catch block shows the
                ' message.
                frmGeneraciondePeriodos.dias = _diasPeriodo.Trim
                frmGeneraciondePeriodos.ejercicio = cmbEjercicio.Text.Trim
                frmGeneraciondePeriodos.Categoria = _Categoria.Trim
                frmGeneraciondePeriodos.usuario = _usuario
                frmGeneraciondePeriodos.CveEmpresa = _CveEmpresa.Trim
                frmGeneraciondePeriodos.Perespecial1 = _especial1.Trim
                frmGeneraciondePeriodos.Perespecial2 = _especial2.Trim
                frmGeneraciondePeriodos.AplicaSepD = _AplicaSepD
                frmGeneraciondePeriodos.AplicaMesN = _AplicaMesN
                ' Blocks until NC460011 closes.
                frmGeneraciondePeriodos.ShowDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " + ex.Message)
        Finally
            Me.Enabled = True
        End Try

    End Sub
    Private Function ValidaCampos() As Boolean
        ' Applies only to QUINCENAL. Because of ElseIf, the end day is checked only when the start
        ' day is 1. For example, a start on the 16th with an end on the 20th passes, while a start
        ' on the 1st with an end on the 20th is rejected. Accepted end days are 15 and 28 to 31 in
        ' any month, so the 30th of a 31-day month also passes.
        If _Categoria = "QUINCENAL" And Not dtpFechaInicial.Value.Day = 1 Then
            If dtpFechaInicial.Value.Day = 16 Then
            Else
                MessageBox.Show("EN NOMINA QUINCENAL la FECHA de INICIO el DIA debe ser 1 'o' 16", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaInicial.Focus()
                Return False
            End If
        ElseIf _Categoria = "QUINCENAL" And Not dtpFechaFinal.Value.Day = 15 Then
            If dtpFechaFinal.Value.Day = 31 Then
            ElseIf dtpFechaFinal.Value.Day = 28 Then
            ElseIf dtpFechaFinal.Value.Day = 29 Then
            ElseIf dtpFechaFinal.Value.Day = 30 Then
            Else
                MessageBox.Show("FECHA FINAL INCORRECTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaFinal.Focus()
                Return False
            End If
        End If

        Return True
    End Function
    Public Function validaFechas() As Boolean

        ' Equal dates pass. On failure the end date is reset to the current moment before the
        ' warning appears.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaFinal.Focus()
            dtpFechaFinal.Value = DateTime.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function
    Private Sub CargaEjercicios()
        '=========================================================
        ' Nombre:
        '   CargaEjercicios.
        ' Descripción:
        '   Carga en el combo 10 ejercicios, a partir de
        '   ocho años antes del actual.
        '=========================================================
        Dim lSig As Integer
        Dim iInd As Integer
        Dim ejerciciodefault As String

        ejerciciodefault = System.DateTime.Now.Year.ToString
        ' Clearing first keeps repeated calls from adding the years twice.
        Me.cmbEjercicio.Items.Clear()
        lSig = System.DateTime.Now.Year
        lSig = lSig - 8

        ' If the current year is Y, the items run from Y-8 to Y+1, stored as integers.
        For iInd = 1 To 10
            cmbEjercicio.Items.Add(lSig)
            lSig = lSig + 1
        Next iInd
        ' FindStringExact matches the displayed year text. Setting SelectedIndex raises
        ' cmbEjercicio_SelectedIndexChanged, which fills the date pickers.
        cmbEjercicio.SelectedIndex = cmbEjercicio.FindStringExact(ejerciciodefault)


    End Sub
    Private Sub cmbEjercicio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEjercicio.SelectedIndexChanged
        ' CDate reads these strings with the current culture, which must put the day first for
        ' "31/12/" to parse. Each change of year replaces any dates entered earlier.
        _fecIni = CDate("01/01/" + cmbEjercicio.Text.Trim)
        _fecFin = CDate("31/12/" + cmbEjercicio.Text.Trim)
        dtpFechaInicial.Value = _fecIni
        dtpFechaFinal.Value = _fecFin
    End Sub

    Private Sub cmbTipoPeriodo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTipoPeriodo.SelectedIndexChanged
        ' Maps each period type to its pair of codes. Text that matches none of them keeps the
        ' previous pair.
        If cmbTipoPeriodo.Text.Trim = "NOMINA" Then
            _especial1 = "NO"
            _especial2 = "NO"
        ElseIf cmbTipoPeriodo.Text.Trim = "PTU" Then
            _especial1 = "SI"
            _especial2 = "SI"
        ElseIf cmbTipoPeriodo.Text.Trim = "AGUINALDO" Then
            _especial1 = "SI"
            _especial2 = "NO"
        ElseIf cmbTipoPeriodo.Text.Trim = "FONDO AHORRO" Then
            _especial1 = "NO"
            _especial2 = "SI"
        ElseIf cmbTipoPeriodo.Text.Trim = "CANCELADO" Then
            _especial1 = "CN"
            _especial2 = "CN"
        ElseIf cmbTipoPeriodo.Text.Trim = "ESPECIAL" Then
            _especial1 = "ES"
            _especial2 = "ES"
        ElseIf cmbTipoPeriodo.Text.Trim = "REMANENTE" Then
            _especial1 = "RM"
            _especial2 = "RM"
        End If
    End Sub
End Class
End Namespace
