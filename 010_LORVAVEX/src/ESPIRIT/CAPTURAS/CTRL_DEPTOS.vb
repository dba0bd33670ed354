' A Windows Forms user control that shows one worker's history of department changes for a chosen
' company, and lets the user add, edit or delete entries. On load it styles the grid, loads the
' department catalog for the current user and company, and then loads the history into
' dtHISTORIAL, which is bound to the grid. Add and Edit open the entry panel and set _nuevo and
' _modo_Operacion. Grabar reads those two fields to choose between insert and update. Each
' operation builds _descripcionBITA and writes it to the user audit log through CreaBitacora.
' FiltroEmpresa must be set before Load, because the catalog and history queries call Trim on it.
Imports System.ComponentModel
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class CTRL_DEPTOS
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' The worker passed to the constructor. It supplies Clave and the history query, update and
    ''' delete methods.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' The history table bound to the grid. Each load replaces it, and a save patches it in place.
    ''' </summary>
    Private dtHISTORIAL As DataTable
    ''' <summary>
    ''' The department catalog, used both by the F4 lookup and by LostFocus to check typed keys.
    ''' </summary>
    Private dtDEPTOS As DataTable
    Dim m_enable As Boolean
    ''' <summary>
    ''' Set to False while the lookup dialog runs, so that txtClaveDepto_LostFocus skips its check.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Set to True by Agregar and to False by Editar or after an insert. It decides whether Grabar
    ''' inserts or updates.
    ''' </summary>
    Dim _nuevo As Boolean
    Dim _FILTRO_EMPRESA As String
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Holds "NUEVO ", "EDITAR " or "BORRAR ", each with a trailing space. Grabar compares against
    ''' "EDITAR " exactly.
    ''' </summary>
    Dim _modo_Operacion As String

#Region "[FORM]"
    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()
        InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' Turns the edit, delete, save and cancel buttons on or off, but not btnAgregar.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal Value As Boolean)
            m_enable = Value
            btnEditar.Enabled = Value
            btnBorrar.Enabled = Value
            btnGrabar.Enabled = Value
            btnCancelar.Enabled = Value
        End Set
    End Property

    Public Property FiltroEmpresa() As String
        Get
            Return _FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property

    ''' <summary>
    ''' The table style is applied before any binding, so the columns come from
    ''' SetTableStyleHistDeptos_. The catalog is loaded before the history, and both use
    ''' FiltroEmpresa.
    ''' </summary>
    Private Sub CTRL_DEPTOS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyleHistDeptos_()
        SetCatalgosGenerales()
        LoadHistorialDeptosTrabajador()
        pnlBotones1.BringToFront()
        pnlBotones2.SendToBack()
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dt As DataTable = dgHistDeptos.DataSource
            Dim myDataRow As DataRow
            ' Edit mode opens the panel even on an empty grid. In that case _nuevo is still False,
            ' so a save would try an update.
            _modo_Operacion = "EDITAR "
            _nuevo = False
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Reading the current row through BindingContext gives the row under the grid
                    ' cursor in the sorted view, which can differ from the dt.Rows order.
                    myDataRow = CType(dgHistDeptos.BindingContext(dgHistDeptos.DataSource, dgHistDeptos.DataMember).Current, DataRowView).Row
                    ' The row ID and original date are kept in the Tag properties. Grabar uses the
                    ' ID for the update and the date to skip the duplicate-date check.
                    txtClaveDepto.Tag = myDataRow.Item("ID")
                    dtpFecha.Tag = myDataRow.Item("Fecha_Cambio")
                    dtpFecha.Value = CDate(myDataRow.Item("Fecha_Cambio"))
                    txtClaveDepto.Text = CStr(myDataRow.Item("Clave_Depto"))
                    lblDescripcion.Text = CStr(myDataRow.Item("Nombre_Depto"))

                    txtClaveDepto.Text = txtClaveDepto.Text.Trim
                    lblDescripcion.Text = lblDescripcion.Text.Trim

                    _descripcionBITA = "HISTORIAL DEPARTAMENTOS, Operacion: " & _modo_Operacion
                    _descripcionBITA &= ", ID: " & txtClaveDepto.Tag
                    _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA &= ", Departamento : " & txtClaveDepto.Text.Trim & ", Fecha: " & Me.dtpFecha.Value.ToShortDateString
                    ' The audit entry is written when edit mode opens, before any save.
                    CreaBitacora()
                End If
            End If
            ' The grid shrinks from 232 to 176 to make room for the entry panel. Grabar and
            ' Cancelar restore 232.
            dgHistDeptos.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            txtClaveDepto.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        ' Grid row 0 is refused. With the view sorted by fecha_cambio, that row is the earliest
        ' movement.
        If Me.dgHistDeptos.CurrentRowIndex = 0 Then
            MessageBox.Show("No se puede eliminar este registro.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim dt As DataTable = dgHistDeptos.DataSource
            Dim myDataRow As DataRow
            Dim ID As Double
            Dim fec As Date
            Dim tipo As Object
            Dim puest As String
            _modo_Operacion = "BORRAR "
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        myDataRow = CType(dgHistDeptos.BindingContext(dgHistDeptos.DataSource, dgHistDeptos.DataMember).Current, DataRowView).Row
                        ID = CDbl(myDataRow.Item("ID"))
                        fec = CDate(myDataRow.Item("Fecha_Cambio"))
                        tipo = myDataRow.Item("tipo_cambio")
                        puest = CStr(myDataRow.Item("Clave_Depto"))

                        ' A null tipo_cambio becomes a single space, so the CStr in the next test
                        ' cannot fail on DBNull.
                        If CInt(IIf(IsDBNull(myDataRow("tipo_cambio")), 1, 2)) = 1 Then
                            tipo = " "
                        End If

                        ' Any tipo_cambio containing "R" marks a row tied to a rehire. Such rows
                        ' are only reported, never deleted here.
                        If InStr(CStr(tipo), "R") <> 0 Then
                            MessageBox.Show("Registro ligado a un Reingreso, Este Registro debe ser Eliminado desde el Reingreso ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            mTRABAJADOR.DeleteMovimientoHistorialDepto(CInt(ID), fec)
                            ' After the database delete, the row is removed locally, so the grid
                            ' updates without a reload.
                            dt.Rows.Remove(myDataRow)
                            dgHistDeptos.Focus()

                            _descripcionBITA = "HISTORIAL DEPARTAMENTOS, Operacion: " & _modo_Operacion
                            _descripcionBITA &= ", ID: " & ID.ToString.Trim
                            _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                            _descripcionBITA &= ", Departamento : " & puest.Trim & ", Fecha: " & fec.ToShortDateString
                            CreaBitacora()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If validaDatos() Then
                Dim id As Integer
                Dim ValidaFecha As String

                ' The validation result is a table. The first row whose APLICA is not empty is
                ' taken, and "NO" means another movement already uses that date. If no row
                ' matches, indexing (0) throws and the catch shows the error.
                ValidaFecha = CStr(CLS_TRABAJADOR.ValidaFechaHistorialDPS(mTRABAJADOR.Clave.Trim, FiltroEmpresa.Trim, dtpFecha.Value, "D").Select("APLICA <> ''")(0).Item("APLICA"))

                If _modo_Operacion = "EDITAR " Then
                    ' When editing with the date unchanged, the only movement on that date is the
                    ' record itself, so the conflict check is bypassed.
                    If dtpFecha.Value = dtpFecha.Tag Then ValidaFecha = "SI"
                End If

                If ValidaFecha.Trim = "NO" Then
                    MessageBox.Show("Ya existe movimiento con la fecha seleccionada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' An insert reloads the whole table so the new row shows with its database ID. An
                ' update patches only the matching local row, which keeps the grid position.
                If _nuevo = True Then
                    id = 0
                    InsertHitoricoDeptos()
                    MessageBox.Show("Registro Agregado Exitosamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    _nuevo = False
                    LoadHistorialDeptosTrabajador()
                Else
                    ' This is the ID stored in Tag by btnEditar_Click.
                    id = CInt(txtClaveDepto.Tag)
                    mTRABAJADOR.UpdateMovimientoHistorialDepto(id, dtpFecha.Value, txtClaveDepto.Text, FiltroEmpresa.Trim)
                    MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' The local row is found by ID with DataTable.Select. If the ID is not found,
                    ' the grid keeps its old values.
                    Dim dr() As DataRow = dtHISTORIAL.Select("ID=" & id.ToString)
                    If dr.Length > 0 Then
                        dr(0)("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave.Trim
                        dr(0)("fecha_cambio") = dtpFecha.Value
                        dr(0)("Clave_Depto") = txtClaveDepto.Text.Trim
                        dr(0)("Nombre_Depto") = lblDescripcion.Text.Trim
                    End If
                End If

                ' On insert the ID logged is 0, because the new ID is not read back.
                _descripcionBITA = "HISTORIAL DEPARTAMENTOS, Operacion GRABA: " & _modo_Operacion
                _descripcionBITA &= ", ID: " & id.ToString
                _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim & ", Empresa : " & _FILTRO_EMPRESA.Trim
                _descripcionBITA &= ", Departamento : " & txtClaveDepto.Text.Trim & ", Fecha: " & Me.dtpFecha.Value.ToShortDateString
                CreaBitacora()
            End If
            ' The panel closes whenever the save completes. The duplicate-date exit above leaves
            ' it open so the user can change the date.
            pnlNuevo.Visible = False
            pnlBotones2.SendToBack()
            dgHistDeptos.Height = 232
            dgHistDeptos.Focus()
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()
        dgHistDeptos.Height = 232
        dgHistDeptos.Focus()
    End Sub

    Private Sub txtClaveDepto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveDepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' The flag suppresses LostFocus validation while the lookup runs, because opening it
            ' moves focus off the box.
            lContinua = False
            ayudaDeptos()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveDepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveDepto.DoubleClick
        lContinua = False
        ayudaDeptos()
        lContinua = True
    End Sub

    Private Sub txtClaveDepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveDepto.LostFocus
        Try
            ' This runs only outside a lookup and only when text is present. An empty box is left
            ' as is.
            If lContinua Then
                If Me.txtClaveDepto.Text.Trim <> String.Empty Then
                    Dim r() As DataRow
                    ' Single quotes are doubled for the Select filter, so a key such as A'B
                    ' becomes 'A''B'. The match is exact apart from trimming.
                    r = dtDEPTOS.Select("Clave_Depto='" & txtClaveDepto.Text.Trim.Replace("'", "''") & "'")
                    If r.Length > 0 Then
                        ' The stored key and name replace what was typed. The else branch clears
                        ' both fields and sends focus back to the box.
                        txtClaveDepto.Text = Trim(CStr(r(0)("Clave_Depto")))
                        lblDescripcion.Text = Trim(CStr(r(0)("Nombre_Depto")))
                    Else
                        MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveDepto.Text = ""
                        lblDescripcion.Text = ""
                        txtClaveDepto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveDepto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The current cell is pinned to column 0 and the whole row is selected, so clicks behave like
    ''' row selection.
    ''' </summary>
    Private Sub dgHistDeptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgHistDeptos.CurrentCellChanged
        Dim DataGrid As DataGrid = sender
        Dim GridCell As DataGridCell = New DataGridCell
        GridCell.RowNumber = DataGrid.CurrentRowIndex
        GridCell.ColumnNumber = 0
        DataGrid.CurrentCell = GridCell
        DataGrid.Select(GridCell.RowNumber)
    End Sub

#End Region

#Region "[DATOS]"
    ''' <summary>
    ''' Only the rows are cleared. The table stays bound to the grid until ShowDatos loads it again.
    ''' </summary>
    Public Sub ClearDatos()
        If Not dtHISTORIAL Is Nothing Then
            dtHISTORIAL.Clear()
        End If
    End Sub

    Public Sub ShowDatos()
        LoadHistorialDeptosTrabajador()
    End Sub

    Private Sub LoadHistorialDeptosTrabajador()
        Try
            dtHISTORIAL = mTRABAJADOR.GetHistorialDepartamentosEmpByEmpresa(FiltroEmpresa.Trim)
            ' The name "Deptos" must match the MappingName set in SetTableStyleHistDeptos_, or the
            ' grid falls back to default columns.
            dtHISTORIAL.TableName = "Deptos"
            dtHISTORIAL.DefaultView.Sort = "fecha_cambio"
            ' AllowNew is False, so the grid shows no blank new-row line at the bottom.
            dtHISTORIAL.DefaultView.AllowNew = False
            dgHistDeptos.DataSource = dtHISTORIAL
            If dtHISTORIAL.Rows.Count > 0 Then
                dgHistDeptos.SendToRow(0)
                dgHistDeptos.Select(0)
            End If
        Catch ex As Exception
            MessageBox.Show("LoadHistorialDeptosTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaDeptos()
        Try
            Dim row As DataRow
            ' The lookup returns the chosen catalog row, or Nothing, in which case the fields stay
            ' unchanged.
            row = Funciones.ayudaF4x_(Me.dtDEPTOS, "", "Catálogo de Departamentos", _
                                                   "Nombre_Depto", "Departamento", _
                                                   "Clave_Depto", "Clave", "", "", "", "")
            If Not row Is Nothing Then
                txtClaveDepto.Text = CStr(row("Clave_Depto"))
                lblDescripcion.Text = CStr(row("Nombre_Depto"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaDeptos : " & ex.Message)
        End Try
    End Sub

    Private Sub SetCatalgosGenerales()
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, _FILTRO_EMPRESA.Trim)
    End Sub

    Private Sub SetTableStyleHistDeptos_()
        Dim column As New DataGridTextBoxColumn
        Try
            ' This relies on a table style that already exists at index 0 in the grid's
            ' TableStyles.
            Dim ts As DataGridTableStyle = dgHistDeptos.TableStyles(0)
            ts.MappingName = "Deptos"

            column = New DataGridTextBoxColumn
            column.MappingName = "ID"
            column.HeaderText = "ID"
            ' Width 0 hides the ID column while keeping it in the style.
            column.Width = 0
            ts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "Fecha_Cambio"
            column.HeaderText = "Fecha"
            column.Alignment = HorizontalAlignment.Center
            column.Width = 100
            column.NullText = ""
            column.Format = "dd/MM/yyyy"
            ts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "Clave_Depto"
            column.HeaderText = "Clave"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 80
            column.NullText = ""
            ts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "Nombre_Depto"
            column.HeaderText = "Departamento"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 550
            column.NullText = ""
            ts.GridColumnStyles.Add(column)

            column = New DataGridTextBoxColumn
            column.MappingName = "tipo_cambio"
            column.HeaderText = "Movimiento"
            column.Alignment = HorizontalAlignment.Left
            column.Width = 80
            column.NullText = ""
            ts.GridColumnStyles.Add(column)

            ' The grid is read-only and cannot be sorted, so row order stays by fecha_cambio. The
            ' delete rule for row 0 depends on that order.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistDeptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Always returns True, so every save goes on to the date check.
    ''' </summary>
    Private Function validaDatos() As Boolean
        Return True
    End Function

#End Region

#Region "[EVENTOS]"
    ''' <summary>
    ''' Each typed character goes through SoloNumeros. A result of 0 marks the key handled, which
    ''' drops it.
    ''' </summary>
    Private Sub txtClaveDepto_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveDepto.KeyPress
        Dim tecla As Int16
        tecla = CShort(Asc(e.KeyChar))
        tecla = SoloNumeros(tecla, DirectCast(sender, System.Windows.Forms.TextBox).Text)
        If tecla = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Backspace (8), ASCII letters and digits pass. A period (46) passes only when the text has
    ''' none yet. Everything else returns 0. Example: "." typed into "12" is kept, but into "1.2" it
    ''' is dropped.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        If InStr("1234567890QAZWSXEDCRFVTGBYHNUJMIKOLPqazwsxedcrfvtgbyhnujmikolp", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
        Select Case Keyascii
            Case 46
                If InStr(texto, ".") = 0 Then
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function

    ''' <summary>
    ''' The entry fields are cleared but txtClaveDepto.Tag is not. The insert path does not read
    ''' Tag.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        dgHistDeptos.Height = 176
        pnlNuevo.Visible = True
        pnlBotones2.BringToFront()
        dtpFecha.Focus()
        txtClaveDepto.Text = ""
        lblDescripcion.Text = ""
        _nuevo = True
        _modo_Operacion = "NUEVO "
    End Sub

    ''' <summary>
    ''' The new movement is inserted through a stored procedure on a fresh connection. Both Using
    ''' blocks dispose the command and connection even when an error occurs.
    ''' </summary>
    Private Sub InsertHitoricoDeptos()
        Try

            Using _Conexion As New Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            Using _Comando As New Data.SqlClient.SqlCommand
            _Comando.Connection = _Conexion
            ' CommandTimeout is measured in seconds.
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure

            _Comando.CommandText = "sp_CAP_InsertTrabajadorHistorialDepartamento_"

            _Comando.Parameters.Add(New SqlClient.SqlParameter("@CLAVE_TRABAJADOR", mTRABAJADOR.Clave))
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@fecha", dtpFecha.Value))
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@CLAVE_DEPTO", Me.txtClaveDepto.Text))
            ' tipo, REMPLAZA and RCA are sent as fixed values: an empty string, False and an empty
            ' string.
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@tipo", ""))
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@USUARIO", gUSUARIO.Login.Trim))

            _Comando.Parameters.Add(New SqlClient.SqlParameter("@CLAVE_EMPRESA", _FILTRO_EMPRESA.Trim))
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@REMPLAZA", False))
            _Comando.Parameters.Add(New SqlClient.SqlParameter("@RCA", ""))

            _Comando.ExecuteNonQuery()
            End Using
            End Using

        Catch ex As Exception
            MessageBox.Show("InsertHitoricoPuestos : " & ex.Message)
            ' The rethrow makes btnGrabar skip its success message, reload and audit entry. Its
            ' own catch then shows a second message.
            Throw
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The audit entry is built from _descripcionBITA, which the calling handler must fill first.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim Param As New CLS_PARAMETROS
            ' The description is cut to its first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            Param.Bita_Fecha = Now.Date
            Param.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            Param.Bita_Usuario = gUSUARIO.Login.Trim
            ' The executable path and the control's Name identify where the action came from.
            Param.Bita_Ejecuta = Application.ExecutablePath + "   forma : " & Me.Name
            Param.Bita_Descripcion = _descripcionBITA
            Param.Bita_NombrePc = Environ("COMPUTERNAME")
            Param.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
