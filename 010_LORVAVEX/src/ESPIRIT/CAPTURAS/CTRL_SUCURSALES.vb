' Shows a worker's history of branch assignments for one company in a read-only grid, and lets the
' user add, edit or delete movements from a side panel. On load it builds the grid style, fetches
' the branch catalog for the logged-in user and company, and loads the history, so FiltroEmpresa
' must be set before the control is shown. Add and Edit open the panel and set the mode fields.
' Save reads those fields to choose between the insert stored procedure and the worker's update
' call. Each edit start, delete and save builds a text in _descripcionBITA and then calls
' CreaBitacora to write it to the user log.
Imports System.Data
Imports LORVAVEX.DATOS

Namespace ESPIRIT.CAPTURAS
Public Class CTRL_SUCURSALES
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Worker whose history is shown; its key goes into every load, update, delete and log call.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' History table bound to the grid; it is replaced on each reload and patched in place after an
    ''' edit.
    ''' </summary>
    Private dtHISTORIAL As DataTable
    ''' <summary>
    ''' Branch catalog used to validate typed keys and to feed the F4 lookup.
    ''' </summary>
    Private dtSUCURSALES As DataTable
    Private m_enable As Boolean
    ''' <summary>
    ''' Set False while the lookup is open so the LostFocus check does not run on a half-entered key
    ''' when focus leaves the text box.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' True only between Add and a successful Save; Save uses it to choose insert over update.
    ''' </summary>
    Private _nuevo As Boolean
    Private _FILTRO_EMPRESA As String
    ''' <summary>
    ''' Log text built by each handler just before it calls CreaBitacora.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Holds "NUEVO ", "EDITAR " or "BORRAR " with the trailing space; btnGrabar_Click compares
    ''' against "EDITAR " exactly, so the space must be kept.
    ''' </summary>
    Dim _modo_Operacion As String

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

#Region "PROPIEDADES"
    ''' <summary>
    ''' Turns edit, delete, save and cancel on or off together; the add button is left as it is.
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

    ''' <summary>
    ''' Company key used by every load, save and log call; it is trimmed on use, so it must not be
    ''' Nothing once the control loads.
    ''' </summary>
    Public Property FiltroEmpresa() As String
        Get
            Return _FILTRO_EMPRESA
        End Get
        Set(ByVal Value As String)
            _FILTRO_EMPRESA = Value
        End Set
    End Property
#End Region

#Region "PROCEDIMIENTOS DEL SISTEMA"

    Private Sub CTRL_SUCURSALES_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The table style must exist before the history is bound so that its MappingName matches
        ' the table name set on load.
        SetTableStyleHistSucursales_()
        SetCatalgosGenerales()
        LoadHistorialSucursalesTrabajador()
        pnlBotones1.BringToFront()
        pnlBotones2.SendToBack()

    End Sub
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dt As DataTable = dgHistSucursales.DataSource
            _modo_Operacion = "EDITAR "
            _nuevo = False
            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then
                    ' Reads the row under the grid's currency manager, which follows the sorted
                    ' view, so the clicked row is edited rather than the row with the same index
                    ' in the unsorted table.
                    Dim Row As DataRow = CType(CType(dgHistSucursales.BindingContext(dgHistSucursales.DataSource, dgHistSucursales.DataMember), CurrencyManager).Current, DataRowView).Row

                    ' The ID and original date are kept in Tags; Save uses the ID to update the
                    ' row and the date to let an unchanged date pass the duplicate check.
                    txtClaveSucursal.Tag = Row.Item("ID")
                    dtpFecha.Tag = Row.Item("Fecha_Cambio")

                    dtpFecha.Value = CDate(Row.Item("fecha_cambio"))
                    txtClaveSucursal.Text = CStr(Row.Item("CLAVE_SUCURSAL"))
                    lblDescripcion.Text = CStr(Row.Item("nombre_sucursal"))

                    txtClaveSucursal.Text = txtClaveSucursal.Text.Trim
                    lblDescripcion.Text = lblDescripcion.Text.Trim

                    _descripcionBITA = "HISTORIAL SUCURSALES, Operacion: " + _modo_Operacion
                    _descripcionBITA &= ", ID: " & txtClaveSucursal.Tag
                    _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim() & ", Empresa : " & _FILTRO_EMPRESA.Trim
                    _descripcionBITA &= ", Sucursal : " & txtClaveSucursal.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                    ' The log entry is written when editing starts, before any change is saved.
                    CreaBitacora()

                End If
            End If

            ' Shrinks the grid from 232 to 176 to make room for the panel; Save and Cancel restore
            ' 232.
            dgHistSucursales.Height = 176
            pnlNuevo.Visible = True
            pnlBotones2.BringToFront()
            txtClaveSucursal.Focus()

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " + ex.Message)
        End Try
    End Sub
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Dim liTipoCambio As Integer

        ' Row 0 is the earliest movement because the view is sorted by fecha_cambio, and this
        ' handler never deletes it.
        If dgHistSucursales.CurrentRowIndex = 0 Then
            MessageBox.Show("No se puede eliminar este registro.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            Dim dt As DataTable = dgHistSucursales.DataSource
            _modo_Operacion = "BORRAR "
            If dt IsNot Nothing Then

                If dt.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = DialogResult.Yes Then
                        Dim Row As DataRow = CType(CType(dgHistSucursales.BindingContext(dgHistSucursales.DataSource, dgHistSucursales.DataMember), CurrencyManager).Current, DataRowView).Row

                        Dim dID As Double = CDbl(Row.Item("ID"))
                        Dim dFecha As Date = CDate(Row.Item("Fecha_Cambio"))
                        Dim dtipocambio As Object = Row.Item("tipo_cambio")
                        Dim ClaveSucursal As String = CStr(Row.Item("CLAVE_SUCURSAL"))

                        ' A null tipo_cambio becomes a blank so InStr has a string to search.
                        liTipoCambio = IIf(IsDBNull(Row.Item("tipo_cambio")), 1, 2)

                        If liTipoCambio = 1 Then
                            dtipocambio = " "
                        End If
                        ' A type containing R, for example "R" where InStr returns 1, belongs to a
                        ' rehire and is left alone; a blank or null type gives 0 and the delete
                        ' goes ahead.
                        If InStr(dtipocambio, "R") Then
                            MessageBox.Show("Registro ligado a un Reingreso, Este Registro debe ser Eliminado desde el Reingreso ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            ' The database row is removed first and the local row second, so a
                            ' delete that throws leaves the grid unchanged.
                            mTRABAJADOR.DeleteMovimientoHistorialSucursal(CInt(dID), dFecha)
                            dt.Rows.Remove(Row)
                            dgHistSucursales.Focus()

                            '******************** SE CREA BITACORA *********************** 
                            _descripcionBITA = "HISTORIAL SUCURSALES, Operacion: " + _modo_Operacion
                            _descripcionBITA &= ", ID: " & dID.ToString.Trim
                            _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim() & ", Empresa : " & _FILTRO_EMPRESA.Trim
                            _descripcionBITA &= ", Sucursal : " & ClaveSucursal.Trim & ", Fecha: " & dFecha.ToShortDateString
                            '******************** FIN BITACORA *********************** 
                            CreaBitacora()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " + ex.Message)
        End Try

    End Sub
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Dim dID As Integer
        Dim dr As DataRow()
        Dim sAplica As String

        Try
            If validaDatos() Then
                ' Asks the data layer whether a movement may go on the chosen date; only rows with
                ' a non-empty APLICA are kept and the first one decides. If none comes back,
                ' indexing row 0 throws and the catch shows the message.
                Dim rdrFecha() As DataRow = CLS_TRABAJADOR.ValidaFechaHistorialDPS(mTRABAJADOR.Clave.Trim, FiltroEmpresa.Trim, dtpFecha.Value, "S").Select("APLICA <> ''")
                sAplica = CStr(rdrFecha(0).Item("APLICA"))

                ' When editing with the date unchanged, the record would collide with itself, so
                ' the check is forced to pass.
                If _modo_Operacion = "EDITAR " AndAlso dtpFecha.Value = dtpFecha.Tag Then
                    sAplica = "SI"
                End If

                ' On NO the method exits before the panel is closed, so the user can pick another
                ' date.
                If sAplica.Trim = "NO" Then
                    MessageBox.Show("Ya existe movimiento con la fecha seleccionada", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                If _nuevo Then
                    ' A new row has no ID here, so the log shows ID 0.
                    dID = 0
                    InsertHitoricoSucursal()
                    MessageBox.Show("Registro Agregado Exitosamente.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    _nuevo = False
                    ' Reloads the whole history so the inserted row appears in date order.
                    LoadHistorialSucursalesTrabajador()
                Else
                    dID = CInt(txtClaveSucursal.Tag)
                    mTRABAJADOR.UpdateMovimientoHistorialSucursal(dID, dtpFecha.Value, txtClaveSucursal.Text, _FILTRO_EMPRESA.Trim)
                    MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    ' After an update only the matching in-memory row is patched; the history is
                    ' not reloaded.
                    dr = dtHISTORIAL.Select("ID=" + dID.ToString)
                    If dr.Length > 0 Then
                        dr(0).Item("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave.Trim()
                        dr(0).Item("fecha_cambio") = dtpFecha.Value
                        dr(0).Item("CLAVE_SUCURSAL") = txtClaveSucursal.Text.Trim
                        dr(0).Item("nombre_sucursal") = lblDescripcion.Text.Trim

                    End If
                End If

                _descripcionBITA = "HISTORIAL SUCURSALES, Operacion GRABA: " + _modo_Operacion
                _descripcionBITA &= ", ID: " & dID.ToString
                _descripcionBITA &= ", Trabajador: " & mTRABAJADOR.Clave.Trim() & ", Empresa : " & _FILTRO_EMPRESA.Trim
                _descripcionBITA &= ", Sucursal : " & txtClaveSucursal.Text.Trim & ", Fecha: " & dtpFecha.Value.ToShortDateString
                '******************** FIN BITACORA *********************** 
                CreaBitacora()
            End If

            ' An exception, including one rethrown by InsertHitoricoSucursal, skips these lines
            ' and leaves the panel open.
            pnlNuevo.Visible = False
            pnlBotones2.SendToBack()
            dgHistSucursales.Height = 232
            dgHistSucursales.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " + ex.Message)
        End Try
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        pnlNuevo.Visible = False
        pnlBotones2.SendToBack()
        dgHistSucursales.Height = 232
        dgHistSucursales.Focus()

    End Sub

    Private Sub txtClaveSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveSucursal.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' F4 opens the same lookup as a double click.
            lContinua = False
            ayudaSucursales()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveSucursal_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveSucursal.DoubleClick
        lContinua = False
        ayudaSucursales()
        lContinua = True
    End Sub

    Private Sub txtClaveSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveSucursal.LostFocus
        Try
            ' Empty keys are skipped so the user can leave the box blank and move on.
            If lContinua = True AndAlso txtClaveSucursal.Text.Trim <> String.Empty Then
                ' Exact match on the trimmed key; the stored values are trimmed again before
                ' display.
                Dim r() As DataRow = dtSUCURSALES.Select("CLAVE_SUCURSAL='" + txtClaveSucursal.Text.Trim + "'")
                If r.Length > 0 Then
                    txtClaveSucursal.Text = Trim(CStr(r(0).Item("CLAVE_SUCURSAL")))
                    lblDescripcion.Text = Trim(CStr(r(0).Item("nombre_sucursal")))
                Else
                    MessageBox.Show("Clave del puesto no existe", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    ' An unknown key is wiped and focus is returned, so the box does not keep a
                    ' key missing from the catalog whenever this check runs.
                    txtClaveSucursal.Text = ""
                    lblDescripcion.Text = ""
                    txtClaveSucursal.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtPuesto_LostFocus : " + ex.Message)
        End Try
    End Sub

    Private Sub dgHistSucursales_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgHistSucursales.CurrentCellChanged
        Dim dg As DataGrid = sender
        Dim Cell As New DataGridCell
        ' Whatever cell is clicked, focus moves to column 0 of that row and the whole row is
        ' highlighted, so the grid acts as a row selector.
        Cell.RowNumber = dg.CurrentRowIndex
        Cell.ColumnNumber = 0
        dg.CurrentCell = Cell
        dg.Select(Cell.RowNumber)
    End Sub

#End Region

#Region "FUNCIONES Y PROCEDIMIENTOS PUBLICOS"
    ''' <summary>
    ''' Empties the bound table without going to the database; ShowDatos reloads it.
    ''' </summary>
    Public Sub ClearDatos()
        If Not dtHISTORIAL Is Nothing Then
            dtHISTORIAL.Clear()
        End If
    End Sub
    Public Sub ShowDatos()
        LoadHistorialSucursalesTrabajador()
    End Sub

    Private Sub LoadHistorialSucursalesTrabajador()
        Try
            ' Each call replaces the table; its name must stay SUCURSALES to match the grid's
            ' table style.
            dtHISTORIAL = mTRABAJADOR.GetHistorialSucursalesEmpByEmpresa(FiltroEmpresa.Trim)
            dtHISTORIAL.TableName = "SUCURSALES"
            dtHISTORIAL.DefaultView.Sort = "fecha_cambio"
            ' With AllowNew False the grid offers no blank new row, since rows are only added
            ' through the panel.
            dtHISTORIAL.DefaultView.AllowNew = False

            dgHistSucursales.DataSource = dtHISTORIAL

            If dtHISTORIAL.Rows.Count > 0 Then
                ' Moves to the first row in sort order, the earliest movement.
                dgHistSucursales.SendToRow(0)
                dgHistSucursales.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("LoadHistorialSucursalesTrabajador : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "FUNCIONES Y PROCEDIMIENTOS PRIVADOS"

    Private Sub ayudaSucursales()
        Try
            Dim oRow As DataRow
            ' Shows the catalog in a lookup listing description and key; only a returned row
            ' changes the key and name, otherwise they keep their values.
            oRow = PROCNASA.Funciones.ayudaF4x_(dtSUCURSALES, "", "Catálogo de Sucursales", _
                                        "nombre_sucursal", "Descripción", "CLAVE_SUCURSAL" _
                                        , "Clave", "", "", "", "")
            If oRow IsNot Nothing Then
                txtClaveSucursal.Text = CStr(oRow.Item("CLAVE_SUCURSAL"))
                lblDescripcion.Text = CStr(oRow.Item("nombre_sucursal"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaSucursales : " + ex.Message)
        End Try
    End Sub

    Private Sub SetCatalgosGenerales()
        ' The catalog depends on the logged-in user and the company, so FiltroEmpresa must be set
        ' before Load.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _FILTRO_EMPRESA.Trim)
    End Sub

    Private Sub SetTableStyleHistSucursales_()
        Dim TxtCol As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try
            ' Reuses the first table style, which must already exist on the grid; an empty
            ' collection ends up in the catch.
            Dim ts As DataGridTableStyle = dgHistSucursales.TableStyles.Item(0)
            ts.MappingName = "SUCURSALES"

            TxtCol = New DataGridTextBoxColumn
            With TxtCol
                .MappingName = "ID"
                .HeaderText = "ID"
                ' Width 0 hides the ID while keeping it bound, so each row still carries it for
                ' edit and delete.
                .Width = 0
            End With
            ts.GridColumnStyles.Add(TxtCol)

            TxtCol = New DataGridTextBoxColumn
            With TxtCol
                .MappingName = "fecha_cambio"
                .HeaderText = "Fecha"
                .Alignment = HorizontalAlignment.Center
                .Width = 100
                .NullText = ""
                .Format = "dd/MM/yyyy"
            End With
            ts.GridColumnStyles.Add(TxtCol)

            TxtCol = New DataGridTextBoxColumn
            With TxtCol
                .MappingName = "CLAVE_SUCURSAL"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(TxtCol)

            TxtCol = New DataGridTextBoxColumn
            With TxtCol
                .MappingName = "nombre_sucursal"
                .HeaderText = "Sucursal"
                .Alignment = HorizontalAlignment.Left
                .Width = 550
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(TxtCol)

            TxtCol = New DataGridTextBoxColumn
            With TxtCol
                .MappingName = "tipo_cambio"
                .HeaderText = "Movimiento"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(TxtCol)

            ' Read-only with sorting off keeps the date order fixed, which the delete guard on row
            ' 0 depends on.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyleSucursales_ : " + ex.Message)
        End Try

    End Sub

    Private Function validaDatos() As Boolean
        Return True
    End Function

    Private Sub txtClaveSucursal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClaveSucursal.KeyPress
        ' A zero result from SoloNumeros swallows the key.
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = CShort(SoloNumeros(Keyascii, CType(sender, TextBox).Text))
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Allows backspace, digits and letters; any other character returns 0, except the period case
    ''' below.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = CShort(Keys.Back) Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890QAZWSXEDCRFVTGBYHNUJMIKOLPqazwsxedcrfvtgbyhnujmikolp", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
            ' A period (code 46) is not in the allowed list but is let through when the text has
            ' none yet: with "12" it is accepted, with "1.2" it returns 0.
            Select Case Keyascii
                Case 46
                    If InStr(texto, ".") = 0 Then
                        SoloNumeros = Keyascii
                    End If
            End Select
        End If
    End Function

    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
        ' Clears the key and name but keeps the last date in the picker.
        dgHistSucursales.Height = 176
        pnlNuevo.Visible = True
        pnlBotones2.BringToFront()
        dtpFecha.Focus()

        txtClaveSucursal.Text = ""
        lblDescripcion.Text = ""

        _nuevo = True
        _modo_Operacion = "NUEVO "

    End Sub
    Private Sub InsertHitoricoSucursal()
        Try
            Using conn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            Using cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = conn
                ' CommandTimeout is in seconds.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertTrabajadorHistorialSucursal_"
                .Parameters.Add("@CLAVE_TRABAJADOR", mTRABAJADOR.Clave)
                .Parameters.Add("@fecha", dtpFecha.Value)
                .Parameters.Add("@CLAVE_SUCURSAL", txtClaveSucursal.Text)
                ' Movements captured here send @tipo and @RCA empty and @REMPLAZA as False.
                .Parameters.Add("@tipo", "")
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@CLAVE_EMPRESA", _FILTRO_EMPRESA.Trim)
                .Parameters.Add("@REMPLAZA", False)
                .Parameters.Add("@RCA", "")
                .ExecuteNonQuery()
            End With
            End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("InsertHitoricoPuestos : " + ex.Message)
            ' Rethrows after the message so btnGrabar_Click skips its success message and reload.
            Throw
        End Try
    End Sub
    Private Sub CreaBitacora()
        Try
            ' The description is first cut to its first 2000 characters, so a long text loses its
            ' tail.
            Dim oParametros As New CLS_PARAMETROS

            '************************ INICIO DE BITACORA *********************** 
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            ' Date and time are stored separately, the time as HH:mm:ss text.
            oParametros.Bita_Fecha = Now.Date
            oParametros.Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
            oParametros.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the running program path and this control's name as the source.
            oParametros.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            oParametros.Bita_Descripcion = _descripcionBITA
            oParametros.Bita_NombrePc = Environ("COMPUTERNAME")
            oParametros.InsertBitacoraUsuarios()
            '************************ FIN DE BITACORA *********************** 
        Catch ex As Exception
            ' Errors are only shown, so a failed log entry does not undo the save or delete that
            ' came before it.
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try


    End Sub
#End Region

End Class
End Namespace
