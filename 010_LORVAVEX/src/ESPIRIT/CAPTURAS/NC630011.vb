' Captures a profile's key and description along with its tree of permissions, saves them through
' CLS_GENERAL and writes user log entries through CLS_PARAMETROS. On load the permission rows for
' cvePerfil fill TreeDatos recursively, linking rows by IDPADRE00 under a root tagged 0. When
' Operacion is "E" the key box is locked and the stored description is read back. Accept checks
' both fields, then saves the profile and then its permissions from the tree and dtPERMISOSfil. A
' log entry follows both the edit load and a successful save.
Namespace ESPIRIT.CAPTURAS
Public Class NC630011
    ''' <summary>
    ''' dtPERFILES holds the rows read back in edit mode. dtPERFILES2 is used only by the duplicate
    ''' check in ValidaExiste.
    ''' </summary>
    Dim dtPERFILES As New System.Data.DataTable
    Dim dtPERFILES2 As New System.Data.DataTable
    ''' <summary>
    ''' dtPERMISOS drives the tree building. dtPERMISOSfil is a second load of the same rows, passed
    ''' along with the tree when permissions are saved.
    ''' </summary>
    Dim dtPERMISOS As New System.Data.DataTable
    Dim dtPERMISOSfil As New System.Data.DataTable
    Dim _operacion As String
    Dim _usuario As String
    Dim _cvePerfil As String
    ''' <summary>
    ''' Text of the next log entry. It is built just before each CreaBitacora call, which cuts it to
    ''' its first 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    'Tabla para la Clase del Utilitario General
    Dim mPERFILES As CLS_GENERAL
    '<summary> [Property]: usuario </summary>
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    '<summary> [Property]: operacion </summary>
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    '<summary> [Property]: Clave del Perfil </summary>
    Public Property cvePerfil() As String
        Get
            Return _cvePerfil
        End Get
        Set(ByVal Value As String)
            _cvePerfil = Value
        End Set
    End Property
    ''' <summary>
    ''' The form is shown before the catalogs are read, so the tree fills on a visible window.
    ''' Exceptions are shown in a message box and the form stays open.
    ''' </summary>
    Private Sub NC630011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            'Activa Catalogos Generales
            SetCatalogosGenerales()
            txtcvePerfil.Focus()
        Catch ex As Exception
            MessageBox.Show("NC630011_Load : " & ex.Message)
        End Try
    End Sub
    

    ''' <summary>
    ''' A non-modal form is disposed here. A modal one is left for the caller to dispose.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' The tree is always filled first. Stored data is loaded only for "E", so any other value,
    ''' such as "A", leaves the fields blank.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        'Toma Catalogos Generales
        TomaCatalogos()
        If Operacion = "E" Then
            'Toma Datos a Modificar
            TomaDatos()
        End If
    End Sub

    ''' <summary>
    ''' Uses the first row whose clave equals the trimmed key, with quotes doubled so the Select
    ''' filter stays valid. If no row matches, the (0) index throws, and Load's catch reports it.
    ''' </summary>
    Private Sub TomaDatos()
        txtcvePerfil.Enabled = False
        dtPERFILES = CLS_GENERAL.GetCatPerfiles(_cvePerfil.Trim)
        Dim aRow As System.Data.DataRow = dtPERFILES.Select("clave = '" & _cvePerfil.Trim.Replace("'", "''") & "'")(0)


        ' A DBNull column gives an empty text box instead of an error.
        txtcvePerfil.Text = If(Not IsDBNull(aRow("clave")), Trim(aRow("clave")), "")
        txtDescripcion.Text = If(Not IsDBNull(aRow("descripcion")), Trim(aRow("descripcion")), "")


        txtcvePerfil.Enabled = False
        ' TomaDatos runs only in "E" mode, so this IIf always gives "EDITAR" here.
        _descripcionBITA = "CATALOGO PERFILES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Perfil: " & txtcvePerfil.Text.Trim & "-" & txtDescripcion.Text.Trim
        CreaBitacora()
    End Sub
    ''' <summary>
    ''' A fresh CLS_GENERAL is built on each click, and nothing is saved unless validation passes.
    ''' The profile is saved before its permissions, and if either call throws, the log entry and
    ''' the confirmation are skipped.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mPERFILES = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mPERFILES
                    .CvePerfil = txtcvePerfil.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                    'actualizar perfil
                    mPERFILES.ActualizaPerfiles()
                    'actualizar permisos
                    mPERFILES.ActualizaPerfilesGral(TreeDatos, dtPERMISOSfil)
                    ' This line is reached only after both updates have returned without an
                    ' exception.
                    _descripcionBITA = "CATALOGO PERFILES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                    _descripcionBITA &= ", Perfil: " & txtcvePerfil.Text.Trim & "-" & txtDescripcion.Text.Trim
                    CreaBitacora()
                    MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End With
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Called on every focus loss of the key box. If the typed key already exists, the box is
    ''' emptied and refocused, so an existing clave cannot be kept there.
    ''' </summary>
    Private Sub ValidaExiste()
        dtPERFILES2 = CLS_GENERAL.GetCatPerfiles(txtcvePerfil.Text.Trim)

        Dim PERFILES2() As System.Data.DataRow = dtPERFILES2.Select("clave='" & txtcvePerfil.Text.Trim.Replace("'", "''") & "'")

        If PERFILES2.Length > 0 Then
            MessageBox.Show("El perfil ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcvePerfil.Text = ""
            txtcvePerfil.Focus()
        End If

    End Sub
    ''' <summary>
    ''' The key is checked before the description, and only the first empty field is reported and
    ''' focused. Text made only of spaces counts as empty.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim Valido As Boolean = True
        If txtcvePerfil.Text.Trim = "" Then
            Valido = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcvePerfil.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            Valido = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If
        Return Valido
    End Function
    Private Sub txtcvePerfil_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcvePerfil.LostFocus
        ValidaExiste()
    End Sub
    '<summary> [Method]: TomaCatalogosGenerales </summary>
    Private Sub TomaCatalogos()
        'Llena Menu de Permisos del Perfil
        SetMenuTreeView(_cvePerfil.Trim)
    End Sub
    '<summary> [Method]: SetMenuTreeView </summary>
    Private Sub SetMenuTreeView(ByVal Perfil As String)
        Try
            ' Clearing first keeps a reload from adding the nodes a second time.
            TreeDatos.Nodes.Clear()
            dtPERMISOS = CLS_GENERAL.LlenaPerfiles(Perfil.Trim)
            dtPERMISOSfil = CLS_GENERAL.LlenaPerfiles(Perfil.Trim)
            ' Tag 0 matches the top-level rows, whose IDPADRE00 is 0. The root itself is always
            ' checked.
            Dim nodAUX As New TreeNode("Acceso de Datos")
            nodAUX.Tag = 0
            nodAUX.Checked = True
            TreeDatos.Nodes.Add(nodAUX)
            SetMenuTreeViewAux(Perfil.Trim, nodAUX)
            nodAUX.Expand()
        Catch ex As Exception
            MessageBox.Show("SetMenuView : " & ex.Message)
        End Try
    End Sub
    Private Sub TreeDatos_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeDatos.AfterSelect
    End Sub
    '<summary> [Method]: SetMenuTreeViewAux </summary>
    Private Function SetMenuTreeViewAux(ByVal Perfil As String, ByVal Parent As TreeNode) As Integer
        Try
            For Each myRow As DataRow In dtPERMISOS.Select("IDPADRE00=" & Parent.Tag)
                Dim newID As Integer = myRow("ID")
                Dim newTXT As String = IIf(Not IsDBNull(myRow("opcion00")), myRow("opcion00"), "")
                Dim newCHK As Boolean = IIf(Not IsDBNull(myRow("permiso")), myRow("permiso"), False)
                Dim newNODE As New TreeNode(newTXT)
                newNODE.Tag = newID
                newNODE.Checked = newCHK
                SetMenuTreeViewAux(Perfil, newNODE)
                Parent.Nodes.Add(newNODE)
            Next
        Catch ex As Exception
            MessageBox.Show("SetMenuTreeViewAux : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Checking or unchecking a node copies that state to its children. Each child's change raises
    ''' AfterCheck again, so the state spreads through the whole subtree.
    ''' </summary>
    Private Sub TreeDatos_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeDatos.AfterCheck
        Dim ParentNode, aNode As TreeNode
        ParentNode = e.Node          'retrieve Parent node.
        For Each aNode In ParentNode.Nodes   ' check all childnodes of parentnode
            If ParentNode.Checked = True Then
                aNode.Checked = True
            Else
                aNode.Checked = False
            End If
        Next aNode
    End Sub
    ''' <summary>
    ''' Records the current date, the time as HH:mm:ss, the login from gUSUARIO, the executable path
    ''' with the form name, and the COMPUTERNAME variable. A failure shows a message but does not
    ''' stop the caller.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim myPARAMETROS As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            myPARAMETROS.Bita_Fecha = Now.Date
            myPARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            myPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            myPARAMETROS.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath + "   forma : " + Me.Name
            myPARAMETROS.Bita_Descripcion = _descripcionBITA
            myPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            myPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
