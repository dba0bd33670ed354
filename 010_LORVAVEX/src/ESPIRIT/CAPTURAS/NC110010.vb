' Shows a worker's basic kardex record in a form that is built with a worker key. On load it
' fetches the record, fills the name fields, dates and photo, and adds the affiliation and absence
' controls to their tab pages. It then disables the header fields. Closing the form, or pressing
' btnCerrar, releases the worker in the kardex under "CONSULTA". The parameterless constructor
' leaves the key empty, so loading does nothing.
Namespace ESPIRIT.CAPTURAS
Public Class NC110010
    Private mTRABAJADOR As CLS_TRABAJADOR
    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' Passed to each auxiliary control's EnableControles. Only the keyed constructor sets them
    ''' True; otherwise they stay False.
    ''' </summary>
    Private _activa_controles_movs, _activa_controles_ause As Boolean
    ''' <summary>
    ''' Set only after a successful load, and it gates creation of the auxiliary controls.
    ''' </summary>
    Private _kardex_cargado As Boolean

    Private WithEvents usrNOTAS As CTRL_NOTAS
    Private WithEvents usrAFILIATORIOS As CTRL_AFILIATORIOS
    Private WithEvents usrAUSENTISMOS As CTRL_AUSENTISMOS
    Private _CLAVE_EMPRESA As String
    ''' <summary>
    ''' Must be set before the form loads with a key, because SetControlesAuxiliares trims it. A
    ''' Nothing value raises an exception there, which is shown as a message.
    ''' </summary>
    Public Property CLAVE_EMPRESA() As String
        Get
            Return _CLAVE_EMPRESA
        End Get
        Set(ByVal Value As String)
            _CLAVE_EMPRESA = Value
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
        _CLAVE_TRABAJADOR = ""
    End Sub

    Public Sub New(ByVal ClaveTrabajador As String)
        InitializeComponent()
        _CLAVE_TRABAJADOR = ClaveTrabajador
        _activa_controles_movs = True
        _activa_controles_ause = True
    End Sub

    Private Sub NC110010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A whitespace-only key counts as empty.
            If _CLAVE_TRABAJADOR.Trim <> String.Empty Then
                LoadKardexTrabajador(_CLAVE_TRABAJADOR)
                If _kardex_cargado Then SetControlesAuxiliares()
                ' Runs even when the load failed, so the fields are disabled either way.
                DeshabilitaCampos()
            End If
        Catch ex As Exception
            MessageBox.Show("NC110010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub NC110010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward, as Tab does.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    Private Sub NC110010_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Libera el trabajador en el kardex
        If mTRABAJADOR IsNot Nothing Then
            ' When the form is closed through btnCerrar, this runs again after that handler's own
            ' release call.
            CLS_TRABAJADOR.ExitTrabajadorenLinea(mTRABAJADOR.ClaveCompania.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login.Trim, "CONSULTA")
        End If
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        'Libera el trabajador en el kardex
        If mTRABAJADOR IsNot Nothing Then
            CLS_TRABAJADOR.ExitTrabajadorenLinea(mTRABAJADOR.ClaveCompania.Trim, _CLAVE_TRABAJADOR, gUSUARIO.Login.Trim, "CONSULTA")
        End If
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub LoadKardexTrabajador(ByVal ClaveTrabajador As String)
        Try
            ' If this returns Nothing, the With block throws before _kardex_cargado is set, so it
            ' stays False and the message is shown.
            mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexBasico(ClaveTrabajador)
            With mTRABAJADOR
                txtClaveTrabajador.Text = .Clave.Trim
                txtNombre.Text = .Nombre.Trim
                txtPaterno.Text = .Paterno.Trim
                txtMaterno.Text = .Materno.Trim

                ' When FechaAlta is Date.MinValue, the alta box shows FechaIngreso and the ingreso
                ' box is blank. Otherwise the alta box shows FechaAlta and the ingreso box shows
                ' FechaIngreso.
                mskFechaAlta.Text = CStr(IIf(.FechaAlta = Date.MinValue, .FechaIngreso.ToShortDateString, .FechaAlta))
                mskFechaIngreso.Text = CStr(IIf(.FechaAlta = Date.MinValue, "", .FechaIngreso.ToShortDateString))

                picFoto.Image = .GetFotografia()
            End With
            _kardex_cargado = mTRABAJADOR IsNot Nothing
        Catch ex As Exception
            MessageBox.Show("LoadKardexTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub SetControlesAuxiliares()
        Try
            ' Both controls get the same worker instance loaded above.
            usrAFILIATORIOS = New CTRL_AFILIATORIOS(mTRABAJADOR)
            usrAFILIATORIOS.EnableControles = _activa_controles_movs
            usrAFILIATORIOS.CLAVE_EMPRESA = CLAVE_EMPRESA.Trim
            tpMovimientos.Controls.Add(usrAFILIATORIOS)

            usrAUSENTISMOS = New CTRL_AUSENTISMOS(mTRABAJADOR)
            usrAUSENTISMOS.EnableControles = _activa_controles_ause
            usrAUSENTISMOS.CveEmpresa = CLAVE_EMPRESA.Trim
            tpAusentismos.Controls.Add(usrAUSENTISMOS)
        Catch ex As Exception
            MessageBox.Show("SetControlesAuxiliares : " & ex.Message)
        End Try
    End Sub

    Private Sub DeshabilitaCampos()
        txtClaveTrabajador.Enabled = False
        txtPaterno.Enabled = False
        txtMaterno.Enabled = False
        txtNombre.Enabled = False
        mskFechaAlta.Enabled = False
        mskFechaIngreso.Enabled = False
        ' The disabled fields are kept on a white background.
        txtClaveTrabajador.BackColor = Color.White
        txtPaterno.BackColor = Color.White
        txtMaterno.BackColor = Color.White
        txtNombre.BackColor = Color.White
        mskFechaAlta.BackColor = Color.White
        mskFechaIngreso.BackColor = Color.White
    End Sub

End Class
End Namespace
