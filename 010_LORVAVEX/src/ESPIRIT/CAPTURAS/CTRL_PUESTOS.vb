' A Windows Forms user control that lists one worker's job-position history for the company in
' FiltroEmpresa and lets the user add, edit and delete entries. On load it styles the grid,
' fetches the position catalog filtered by login, company and department, and then binds the
' history table to dgDatos. btnAgregar and btnEditar open pnlNuevo and set _nuevo and
' _modo_Operacion. btnGrabar reads those two fields to choose an insert through a stored procedure
' or an update through CLS_TRABAJADOR. Opening an edit, deleting and saving each build
' _descripcionBITA and pass it to CreaBitacora as an audit entry. FiltroEmpresa and FiltroDepto
' need values before the control loads, because the load path calls Trim on both.
#Region "Imports"
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
#End Region
Namespace ESPIRIT.CAPTURAS


Public Class CTRL_PUESTOS
    Inherits System.Windows.Forms.UserControl

#Region "DECLARACION DE ARCHIVOS"
    ''' <summary>
    ''' Worker whose history is shown, given by the constructor; used for every data call and for
    ''' the Trabajador part of each audit text.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' History table bound to dgDatos; replaced on every load and patched in place after an update.
    ''' </summary>
    Private dtHISTORIAL As DataTable
    ''' <summary>
    ''' Position catalog used both to validate a typed key on LostFocus and as the source of the F4
    ''' help list.
    ''' </summary>
    Private dtPUESTOS As DataTable
    Private m_enable As Boolean
    ''' <summary>
    ''' Set to False while the help picker is open, so the LostFocus validation does not fire when
    ''' the picker takes focus from txtClavePuesto.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' True after btnAgregar, False after btnEditar or a successful insert; btnGrabar uses it to
    ''' choose insert or update.
    ''' </summary>
    Dim _nuevo As Boolean
    Private _FILTRO_EMPRESA As String
    Private _FILTRO_DEPTO As String
    ''' <summary>
    ''' Audit text that each handler builds just before calling CreaBitacora, which reads it and
    ''' cuts it to 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Holds "NUEVO ", "EDITAR " or "BORRAR " with a trailing space; btnGrabar compares against
    ''' "EDITAR " exactly, so the space is part of the value.
    ''' </summary>
    Private _modo_Operacion As String
#End Region


#Region " Windows Form Designer generated code "


    Public Sub New(Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mTRABAJADOR = Trabajador
    End Sub

#End Region

#Region "PROPIEDADES"

    ''' <summary>
    ''' Enables or disables edit, delete, save and cancel together; btnAgregar is not touched by
    ''' this setter.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal value As Boolean)
            m_enable = value
            btnEditar.Enabled = value
            btnBorrar.Enabled = value
            btnGrabar.Enabled = value
            btnCancelar.Enabled = value
        End Set
    End Property

    Public Property FiltroEmpresa() As String
        Get
            Return Me._FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            Me._FILTRO_EMPRESA = Value
        End Set
    End Property

    Public Property FiltroDepto() As String
        Get
            Return Me._FILTRO_DEPTO
        End Get
        Set(ByVal Value As String)
            Me._FILTRO_DEPTO = Value
        End Set
    End Property


#End Region

#Region "METODOS"
    ''' <summary>
    ''' The table style is set up before any data is bound, and the catalog is loaded before the
    ''' history.
    ''' </summary>
    Private Sub CTRL_PUESTOS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyleHistPuestos_()
        SetCatalgosGenerales()
        LoadHistorialPuestosTrabajador()
        Me.pnlBotones1.BringToFront()
        Me.pnlBotones2.SendToBack()

    End Sub

    ''' <summary>
    ''' Copies the grid's current row into the edit panel. The row ID goes into txtClavePuesto.Tag
    ''' and the original date into dtpFecha.Tag, so btnGrabar can tell whether the date changed. The
    ''' audit entry is written when the panel opens, not when changes are saved. With an empty grid
    ''' the panel still opens, but the fields are left as they were.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Dim dtTemp As DataTable
        Dim dRow As DataRow
        Try
            dtTemp = dgDatos.DataSource
            _modo_Operacion = "EDITAR "
            _nuevo = False

            If Not dtTemp Is Nothing Then
                If dtTemp.Rows.Count > 0 Then
                    ' The BindingContext's Current row follows the sorted view. A position in
                    ' dtTemp.Rows could point to a different record.
                    dRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                    txtClavePuesto.Tag = dRow.Item("ID")
                    dtpFecha.Tag = dRow.Item("Fecha_Cambio")
                    dtpFecha.Value = dRow.Item("fecha_cambio")
                    txtClavePuesto.Text = dRow.Item("CLAVE_PUESTO")
                    lblDescripcion.Text = dRow.Item("nombre_puesto")
                    txtClavePuesto.Text = txtClavePuesto.Text.Trim
                    lblDescripcion.Text = lblDescripcion.Text.Trim

                    _descripcionBITA = "HISTORIAL PUESTOS, Operacion: " & _modo_Operacion
                    _descripcionBITA &= ", ID: " & txtClavePuesto.Tag
                    _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA &= ", Puesto : " & txtClavePuesto.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                    CreaBitacora()

                End If
            End If

            ' Shrinks the grid from 232 to 176 to make room for pnlNuevo; btnGrabar and
            ' btnCancelar restore 232.
            dgDatos.Height = 176
            pnlNuevo.Visible = True
            Me.pnlBotones2.BringToFront()
            txtClavePuesto.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim dtTemp As DataTable
        Dim dRow As DataRow
        Dim iId As Double

        ' Index 0 of the view sorted by fecha_cambio is the earliest movement, and it can never be
        ' deleted from here.
        If dgDatos.CurrentRowIndex = 0 Then
            MessageBox.Show("No se puede eliminar este registro.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            dtTemp = dgDatos.DataSource
            _modo_Operacion = "BORRAR "
            Dim dtfecha As Date
            Dim vdtipoCambio As Object
            Dim vdCausaCambio As String

            If Not dtTemp Is Nothing Then
                If dtTemp.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
                        dRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                        iId = dRow.Item("ID")
                        dtfecha = dRow.Item("Fecha_Cambio")
                        vdtipoCambio = dRow.Item("tipo_cambio")
                        vdCausaCambio = dRow.Item("CLAVE_PUESTO")

                        ' A DBNull tipo_cambio is replaced by a single space so InStr always gets
                        ' a string. For example, "R" gives 1, which is treated as True, and the
                        ' delete is blocked; " " gives 0, and the delete goes ahead.
                        If CInt(IIf(IsDBNull(dRow.Item("tipo_cambio")), 1, 2)) = 1 Then
                            vdtipoCambio = " "
                        End If

                        If InStr(vdtipoCambio, "R") Then
                            MessageBox.Show("Registro ligado a un Reingreso, Este Registro debe ser Eliminado desde el Reingreso ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            ' The database delete runs first. If it throws, the local row stays in
                            ' the grid and the catch shows the error.
                            Call mTRABAJADOR.DeleteMovimientoHistorialPuesto(CInt(iId), dtfecha)
                            dtTemp.Rows.Remove(dRow)
                            dgDatos.Focus()

                            _descripcionBITA = "HISTORIAL PUESTOS, Operacion: " & _modo_Operacion
                            _descripcionBITA &= ", ID: " & iId.ToString.Trim
                            _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                            _descripcionBITA &= ", Puesto : " & vdCausaCambio.Trim & ", Fecha: " & dtfecha.ToShortDateString
                            CreaBitacora()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' validaDatos always returns True here. ValidaFechaHistorialDPS, called with "P", is asked
    ''' whether the date is free, and the first row with a non-empty APLICA decides. If no such row
    ''' exists, indexing (0) throws and the catch shows the message.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If validaDatos() = True Then
                Dim lId As Integer
                Dim sAplica As String = CStr(CLS_TRABAJADOR.ValidaFechaHistorialDPS(mTRABAJADOR.Clave.Trim, FiltroEmpresa.Trim, dtpFecha.Value, "P").Select("APLICA <> ''")(0).Item("APLICA"))
                ' An edit that keeps its original date would otherwise collide with itself, so it
                ' is forced to "SI".
                If _modo_Operacion = "EDITAR " AndAlso dtpFecha.Value = dtpFecha.Tag Then
                    sAplica = "SI"
                End If
                ' Exit Sub skips closing the panel, so the user can choose another date and save
                ' again.
                If sAplica.Trim = "NO" Then
                    MessageBox.Show("Ya existe movimiento con la fecha seleccionada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                ElseIf _nuevo = True Then
                    lId = 0
                    ' After inserting, the whole history is reloaded so the new row gets its
                    ' database ID. lId stays 0 in the audit text.
                    Call InsertHitoricoPuestos()
                    MessageBox.Show("Registro Agregado Exitosamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    _nuevo = False
                    Call LoadHistorialPuestosTrabajador()
                Else
                    ' Update path. The ID stored in Tag by btnEditar selects the record, and the
                    ' matching local row is then patched so the grid updates without a reload.
                    lId = txtClavePuesto.Tag

                    mTRABAJADOR.UpdateMovimientoHistorialPuesto(lId, dtpFecha.Value, txtClavePuesto.Text, FiltroEmpresa.Trim)

                    MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Dim Dr() As DataRow = dtHISTORIAL.Select("ID=" & lId.ToString)
                    If Dr.Length > 0 Then
                        Dr(0).Item("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave.Trim
                        Dr(0).Item("fecha_cambio") = dtpFecha.Value
                        Dr(0).Item("CLAVE_PUESTO") = txtClavePuesto.Text.Trim
                        Dr(0).Item("nombre_puesto") = lblDescripcion.Text.Trim
                    End If
                End If

                ' Audit entry for both insert and update; it is not written when the date was
                ' rejected.
                _descripcionBITA = "HISTORIAL PUESTOS, Operacion GRABA: " & _modo_Operacion
                _descripcionBITA &= ", ID: " & lId.ToString
                _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                _descripcionBITA &= ", Puesto : " & txtClavePuesto.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                CreaBitacora()
            End If

            ' The panel is closed and the grid restored only after a save attempt that did not
            ' exit early.
            pnlNuevo.Visible = False
            Me.pnlBotones2.SendToBack()
            dgDatos.Height = 232
            dgDatos.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        pnlNuevo.Visible = False
        Me.pnlBotones2.SendToBack()
        dgDatos.Height = 232
        dgDatos.Focus()
    End Sub
    ''' <summary>
    ''' F4 opens the catalog picker, with LostFocus validation suspended while it is open.
    ''' </summary>
    Private Sub txtClavePuesto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClavePuesto.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F4 Then
            lContinua = False
            Call ayudaPuestos()
            lContinua = True
        End If
    End Sub

    Private Sub txtClavePuesto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClavePuesto.DoubleClick
        lContinua = False
        Call ayudaPuestos()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Checks a typed key against the catalog, doubling single quotes so the filter expression
    ''' stays valid. On a match, the text is replaced by the catalog's key and the description is
    ''' filled in. On a miss, both are cleared and focus returns to the text box.
    ''' </summary>
    Private Sub txtClavePuesto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClavePuesto.LostFocus
        Dim DR() As DataRow
        Try
            If lContinua Then
                If txtClavePuesto.Text.Trim <> String.Empty Then
                    DR = dtPUESTOS.Select("CLAVE_PUESTO='" & txtClavePuesto.Text.Trim.Replace("'", "''") & "'")
                    If DR.Length > 0 Then
                        txtClavePuesto.Text = Trim(DR(0).Item("CLAVE_PUESTO"))
                        lblDescripcion.Text = Trim(DR(0).Item("nombre_puesto"))
                    Else
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClavePuesto.Text = ""
                        lblDescripcion.Text = ""
                        txtClavePuesto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtPuesto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell to column 0 and selects the whole row, so the grid behaves as a row
    ''' picker.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        With CType(sender, DataGrid)
            Dim oCell As New DataGridCell(.CurrentRowIndex, 0)
            .CurrentCell = oCell
            .Select(oCell.RowNumber)
        End With
    End Sub

    ''' <summary>
    ''' Empties the rows but keeps the same table bound to the grid.
    ''' </summary>
    Public Sub ClearDatos()
        If Not dtHISTORIAL Is Nothing Then
            dtHISTORIAL.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Reloads only the history; the position catalog loaded at Load is kept.
    ''' </summary>
    Public Sub ShowDatos()
        Call LoadHistorialPuestosTrabajador()
    End Sub

    ''' <summary>
    ''' TableName "PUESTOS" must equal the table style's MappingName, or the column styles do not
    ''' apply. Sorting by fecha_cambio ascending puts the earliest movement at index 0, which is the
    ''' row btnBorrar refuses to delete. Setting AllowNew to False hides the blank new-row line.
    ''' </summary>
    Private Sub LoadHistorialPuestosTrabajador()
        Try
            dtHISTORIAL = mTRABAJADOR.GetHistorialPuestosEmpByEmpresa(FiltroEmpresa.Trim)
            dtHISTORIAL.TableName = "PUESTOS"
            dtHISTORIAL.DefaultView.Sort = "fecha_cambio"
            dtHISTORIAL.DefaultView.AllowNew = False
            dgDatos.DataSource = dtHISTORIAL
            ' Any nonzero count converts to True, so the grid moves to and selects the first row
            ' only when data exists.
            If dtHISTORIAL.Rows.Count Then
                dgDatos.SendToRow(0)
                dgDatos.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("LoadHistorialPuestosTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the catalog in a picker with description and key columns. When it returns Nothing, the
    ''' fields are left unchanged.
    ''' </summary>
    Private Sub ayudaPuestos()

        Try

            Dim dr As DataRow
            dr = Funciones.ayudaF4x_(dtPUESTOS, _
                         "", _
                         "Catálogo de Puestos", _
                         "nombre_puesto", "Descripción", _
                         "CLAVE_PUESTO", "Clave", _
                         "", "", "", "")
            If dr Is Nothing = False Then
                txtClavePuesto.Text = dr.Item("CLAVE_PUESTO")
                lblDescripcion.Text = dr.Item("nombre_puesto")
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaPuestos : " & ex.Message)
        End Try

    End Sub
    Private Sub SetCatalgosGenerales()
        ' Catalog filtered by the logged-in user plus the company and department filters.
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _FILTRO_EMPRESA.Trim, _FILTRO_DEPTO.Trim)
    End Sub

    ''' <summary>
    ''' Uses the designer's first table style. The ID column has width 0, so it stays hidden while
    ''' its value remains in the row for edit and delete.
    ''' </summary>
    Private Sub SetTableStyleHistPuestos_()
        Dim tcId As New DataGridTextBoxColumn
        Dim tcFecha As New DataGridTextBoxColumn
        Dim tcClave As New DataGridTextBoxColumn
        Dim tcPuesto As New DataGridTextBoxColumn

        Dim tcNMotivoCambio As New DataGridTextBoxColumn
        Dim tcTipoCambio As New DataGridTextBoxColumn

        Try
            With dgDatos.TableStyles(0)
                ''Propiedades
                .MappingName = "PUESTOS"

                ''Columnas 
                tcId = New DataGridTextBoxColumn
                With tcId
                    .MappingName = "ID"
                    .HeaderText = "ID"
                    .Width = 0
                End With

                tcFecha = New DataGridTextBoxColumn
                With tcFecha
                    .MappingName = "fecha_cambio"
                    .HeaderText = "Fecha"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 100
                    .NullText = ""
                    .Format = "dd/MM/yyyy"

                End With

                tcClave = New DataGridTextBoxColumn
                With tcClave
                    .MappingName = "CLAVE_PUESTO"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 80
                    .NullText = ""
                End With

                tcPuesto = New DataGridTextBoxColumn
                With tcPuesto
                    .MappingName = "nombre_puesto"
                    .HeaderText = "Puesto"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 245
                    .NullText = ""
                End With
                'MOTIVO DE CAMBIO
                tcNMotivoCambio = New DataGridTextBoxColumn
                With tcNMotivoCambio
                    .MappingName = "motivo_cambio"
                    .HeaderText = "Motivo de cambio"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 250
                    .NullText = ""
                End With
                'TIPO DE MOVIMIENTO
                tcTipoCambio = New DataGridTextBoxColumn
                With tcTipoCambio
                    .MappingName = "tipo_cambio"
                    .HeaderText = "Movimiento"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 80
                    .NullText = ""
                End With

                .GridColumnStyles.Add(tcId)
                .GridColumnStyles.Add(tcFecha)
                .GridColumnStyles.Add(tcClave)
                .GridColumnStyles.Add(tcPuesto)
                .GridColumnStyles.Add(tcNMotivoCambio)
                .GridColumnStyles.Add(tcTipoCambio)

                ''Propiedades
                .ReadOnly = True
                .RowHeadersVisible = False
                ' Blocking header sorting keeps the grid in fecha_cambio order, which the index-0
                ' delete guard depends on.
                .AllowSorting = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistPuestos_ : " & ex.Message)
        End Try
    End Sub

    Private Function validaDatos() As Boolean
        Return True
    End Function

    Private Sub txtClavePuesto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClavePuesto.KeyPress
        ' SoloNumeros returns 0 to reject a key; e.Handled = True then stops the character from
        ' reaching the text box.
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = CShort(SoloNumeros(Keyascii, CType(sender, TextBox).Text))
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets through backspace (8), digits and ASCII letters, and returns 0 for any other key. A
    ''' period (46) passes only when the text has no period yet. For example, with "12" a period
    ''' returns 46, while with "1.2" it returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Return SoloNumeros
        End If
        ' InStr returns 0 when the character is absent from the allowed list.
        If InStr("1234567890QAZWSXEDCRFVTGBYHNUJMIKOLPqazwsxedcrfvtgbyhnujmikolp", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        Select Case Keyascii
            Case 46
                If InStr(texto, ".") <> 0 Then
                Else
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function
    ''' <summary>
    ''' Opens a blank panel in insert mode. The Tags and the date keep their previous values, but
    ''' the insert path reads neither Tag.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        dgDatos.Height = 176
        pnlNuevo.Visible = True
        Me.pnlBotones2.BringToFront()
        dtpFecha.Focus()
        txtClavePuesto.Text = ""
        lblDescripcion.Text = ""
        _nuevo = True
        _modo_Operacion = "NUEVO "
    End Sub

    ''' <summary>
    ''' Inserts one history row through a stored procedure on its own connection, with tipo,
    ''' causa_cambio and RCA empty and REMPLAZA False. The rethrow sends the error on to btnGrabar's
    ''' catch. That skips the success message and the reload, so the user sees two error boxes.
    ''' </summary>
    Private Sub InsertHitoricoPuestos()
        Try
            Using Conn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Using SqlCmd As New SqlCommand
            With SqlCmd

                'SP 
                .Connection = Conn
                ' The timeout is in seconds, so the call may wait over eight hours.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertTrabajadorHistorialPuesto_"
                .Parameters.Add("@CLAVE_TRABAJADOR", mTRABAJADOR.Clave)
                .Parameters.Add("@fecha", dtpFecha.Value)
                .Parameters.Add("@CLAVE_PUESTO", txtClavePuesto.Text)
                .Parameters.Add("@tipo", "")
                .Parameters.Add("@causa_cambio", "")
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@CLAVE_EMPRESA", _FILTRO_EMPRESA.Trim)
                .Parameters.Add("@REMPLAZA", False)
                .Parameters.Add("@RCA", "")
                .ExecuteNonQuery()
            End With
            End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("InsertHitoricoPuestos : " & ex.Message)
            Throw
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim oParam As New CLS_PARAMETROS

            ' Mid keeps at most the first 2000 characters; a shorter text is left whole.
            _descripcionBITA = Microsoft.VisualBasic.Mid(_descripcionBITA, 1, 2000)

            oParam.Bita_Fecha = Now.Date
            ' The time is stored as a separate 24-hour string next to the date-only value.
            oParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path together with this control's Name.
            oParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = _descripcionBITA
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()
        Catch exc As Exception
            ' An audit failure only shows a message and is not rethrown, so the change it
            ' describes is not undone.
            MessageBox.Show("CreaBitacora : " & exc.Message)
        End Try
    End Sub
#End Region


End Class
End Namespace
