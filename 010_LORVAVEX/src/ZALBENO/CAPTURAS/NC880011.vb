#Region " CLASS DOC. "
' Nombre		: NC880011.vb
' Descripciòn	: Catàlogo de Categoría Departamento
#End Region

#Region " IMPORTS "
Imports LORVAVEX.ZALBENO.CLASSES
#End Region

Namespace ZALBENO.CAPTURAS
''' <summary>
''' Windows form that captures a category-department record made of a key and a description. The
''' caller sets Operacion and CveCategoria before the form loads; with "E" the record is fetched
''' through CLS_GENERAL, shown with the key box disabled, and the viewing is logged. Accept checks
''' both fields, saves them through a new CLS_GENERAL and logs the save. Leaving the key box looks
''' the key up and clears it if it is already in the catalog. Each log entry goes through
''' CreaBitacora, which reads the text its caller has just built in _descripcionBITA.
''' </summary>
Public Class NC880011
    Inherits System.Windows.Forms.Form

#Region " WINDOWS FORM DESIGNER GENERATED CODE "
    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

#Region " VARIABLES Y/O CONSTANTES "
    Private dtCATDEPTO As New DataTable()
    Private dtCATDEPTO2 As New DataTable()
    ''' <summary>
    ''' "E" loads an existing record on open; otherwise it only picks between "ALTA" and "EDITAR" in
    ''' the log text.
    ''' </summary>
    Private _operacion As String
    Private _usuario As String
    Private _cveCategoria As String
    ''' <summary>
    ''' Rebuilt just before each CreaBitacora call, which cuts it to 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String
    Private mCATEGORIADEPTO As CLS_GENERAL
#End Region

#Region "PROPIEDADES"
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    Property CveCategoria() As String
        Get
            Return _cveCategoria
        End Get
        Set(ByVal value As String)
            _cveCategoria = value
        End Set
    End Property
#End Region

#Region " MANEJO DE EVENTOS "

    Private Sub NC880011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Makes the form visible before the possibly slow lookup. If TomaDatos finds no
            ' matching row, its index (0) throws and the catch below reports it.
            Show()
            SetCatalogosGenerales()
            txtcveGrupo.Focus()
        Catch ex As Exception
            MessageBox.Show("NC880011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        DialogResult = DialogResult.Cancel
        Close()
        ' A modal form is left undisposed so the caller can still read DialogResult after
        ' ShowDialog returns.
        If Not Modal Then Dispose(True)
    End Sub

#End Region

#Region " RUTINAS Y FUNCIONES "
    Private Sub SetCatalogosGenerales()

        ' Any value other than "E", including "A" or an unset property, opens the form with empty
        ' fields.
        If Operacion = "E" Then
            TomaDatos()
        End If

    End Sub
    Private Sub TomaDatos()

        txtcveGrupo.Enabled = False
        dtCATDEPTO = CLS_GENERAL.GetCatCategoriaDepto(_cveCategoria.ToUpper.Trim(), 1)

        ' Single quotes are doubled so the key cannot break the filter; a key O'K becomes 'O''K'.
        Dim row As DataRow = dtCATDEPTO.Select("clave_cat = '" & _cveCategoria.ToUpper.Trim().Replace("'", "''") & "'")(0)

        txtcveGrupo.Text = IIf(Not IsDBNull(row.Item("clave_cat")), Trim(row.Item("clave_cat")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(row.Item("descripcion")), Trim(row.Item("descripcion")), "")

        ' Only reached when Operacion is "E", so this always yields "EDITAR".
        _descripcionBITA = "CATALOGO CATEGORIA DEPARTAMENTO, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Grupo : " & txtcveGrupo.Text & "-" & txtDescripcion.Text.Trim
        CreaBitacora()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh CLS_GENERAL per click, so nothing carries over from an earlier save.
        mCATEGORIADEPTO = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mCATEGORIADEPTO
                    .CveGrupo = txtcveGrupo.Text.Trim()
                    .Descripcion = txtDescripcion.Text.Trim()
                End With
                ' The same call is made for new and edited records; only the key and description
                ' are passed.
                mCATEGORIADEPTO.ActualizaCategoriaDepto()

                _descripcionBITA = "CATALOGO CATEGORIA DEPARTAMENTO, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Grupo : " & txtcveGrupo.Text & "-" & txtDescripcion.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try

        End If

    End Sub
    Private Sub ValidaExiste()
        Dim sCveGrupo As String
        sCveGrupo = txtcveGrupo.Text.Trim()

        dtCATDEPTO2 = CLS_GENERAL.GetCatCategoriaDepto(txtcveGrupo.Text.Trim(), 1)
        ' Any matching row counts as a duplicate. Clearing the text and refocusing makes the user
        ' type another key.
        If dtCATDEPTO2.Select("CLAVE_CAT='" & txtcveGrupo.Text.Trim().Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("La clave de Categoria ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveGrupo.Text = ""
            txtcveGrupo.Focus()
        End If
    End Sub
    Private Function ValidaCapturas() As Boolean
        Dim bValida As Boolean
        bValida = True
        ' The key is checked first, so only the first missing field is reported per click.
        If txtcveGrupo.Text.Trim = "" Then
            bValida = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveGrupo.Focus()
        ElseIf txtDescripcion.Text.Trim() = "" Then
            bValida = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If
        Return bValida
    End Function
    Private Sub txtcveGrupo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveGrupo.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Try

            Dim DtControles As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With DtControles
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            ' A failed log write is only shown to the user, so the save or load that called it
            ' still counts as done.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
End Namespace
