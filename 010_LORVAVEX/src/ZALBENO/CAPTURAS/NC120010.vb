' Shows a worker's extra data as a form whose input fields are generated from the columns of a
' table, and saves the edits. Load fills the worker labels, runs a stored procedure keyed by
' company and worker, and then builds one label and one bound input per column through
' SetCamposDatosExtras. On accept, Button1_Click copies every input back into the table by using
' each control's Tag as the column name. If the table is empty it adds a new row; otherwise it
' edits the current bound row. It then calls SaveDatosExtras on the same CLS_DATOsEXTRAS instance
' that loaded the table.
Imports System.Data.SqlClient
Namespace ZALBENO.CAPTURAS
Public Class NC120010
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Created in SetCamposDatosExtras; the instance that loads dtEXTRAS is the one whose
	''' SaveDatosExtras runs on accept.
	''' </summary>
	Dim mEXTRAS As CLS_DATOsEXTRAS
	Dim mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Its columns decide which inputs are built, and its row count decides between inserting and
    ''' modifying on accept.
    ''' </summary>
    Dim dtEXTRAS As DataTable

	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
	End Sub

	''' <summary>
	''' Load dereferences mTRABAJADOR, so the form needs this constructor to have a worker to show.
	''' </summary>
	Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		mTRABAJADOR = Trabajador
	End Sub

	''' <summary>
	''' Trimmed company key taken from the worker in Load and used for the procedure call, the table
	''' load and the clave_empresa field.
	''' </summary>
	Private _cveempresa As String
    Private Sub NC120010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblClave.Text = mTRABAJADOR.Clave
        lblNombre.Text = mTRABAJADOR.Nombre.Trim & " " & mTRABAJADOR.Paterno.Trim & " " & mTRABAJADOR.Materno.Trim
        _cveempresa = mTRABAJADOR.ClaveCompania.Trim

        ' This runs before SetCamposDatosExtras loads and binds the table, so keep this order.
        VerificaTrabajadorExtras(_cveempresa.Trim, lblClave.Text.Trim)
        SetCamposDatosExtras()
    End Sub

	''' <summary>
	''' Each input's Tag holds its column name, and AccessibleDescription holds the column kind set
	''' when the control was built.
	''' </summary>
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Dim Row As DataRow
		Dim ctrl As Control
        Dim oCurr As BindingManagerBase

        Try
            ' With no rows there is no current bound row, so a new row is filled from the controls
            ' and added.
            If dtEXTRAS.Rows.Count = 0 Then
                'Nuevo...
                Row = dtEXTRAS.NewRow
                Row("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave
                For Each ctrl In Me.pnlDatos.Controls
                    ' Labels carry no Tag column, so they are skipped.
                    If Not ctrl.GetType Is GetType(Label) Then
                        ' The match is on the exact type name, so a control derived from these
                        ' types falls through and is not written.
                        Select Case ctrl.GetType.ToString
                            Case "System.Windows.Forms.TextBox"
                                ' Text that CDbl cannot parse, such as "" or "abc", is stored as
                                ' 0.
                                If ctrl.AccessibleDescription = "Decimal" Then
                                    Try
                                        Row(ctrl.Tag) = CDbl(ctrl.Text)
                                    Catch ex As Exception
                                        Row(ctrl.Tag) = 0
                                    End Try
                                ElseIf ctrl.AccessibleDescription = "String" Then
                                    Row(ctrl.Tag) = ctrl.Text
                                End If
                            Case "System.Windows.Forms.ComboBox"
                                ' Index 0 is NO and 1 is SI, in the order the items were added.
                                Row(ctrl.Tag) = CType(ctrl, ComboBox).SelectedIndex
                            Case "System.Windows.Forms.DateTimePicker"
                                Row(ctrl.Tag) = CType(ctrl, DateTimePicker).Value
                        End Select
                    End If
                Next
                dtEXTRAS.Rows.Add(Row)
            Else
                'Modifica...
                oCurr = Me.BindingContext(dtEXTRAS)
                ' This is the current row of the same binding context the controls are bound
                ' through.
                Row = CType(oCurr.Current, System.Data.DataRowView).Row
                Row("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave
                For Each ctrl In Me.pnlDatos.Controls
                    If Not ctrl.GetType Is GetType(Label) Then
                        Select Case ctrl.GetType.ToString
                            Case "System.Windows.Forms.TextBox"
                                If ctrl.AccessibleDescription = "Decimal" Then
                                    Try
                                        Row(ctrl.Tag) = CDbl(ctrl.Text)
                                    Catch ex As Exception
                                        Row(ctrl.Tag) = 0
                                    End Try
                                ElseIf ctrl.AccessibleDescription = "String" Then
                                    Row(ctrl.Tag) = ctrl.Text
                                End If
                            Case "System.Windows.Forms.ComboBox"
                                Row(ctrl.Tag) = CType(ctrl, ComboBox).SelectedIndex
                            Case "System.Windows.Forms.DateTimePicker"
                                Row(ctrl.Tag) = CType(ctrl, DateTimePicker).Value
                        End Select
                    End If
                Next
                ' Commits the pending edit on the bound row before saving.
                oCurr.EndCurrentEdit()
            End If
            mEXTRAS.SaveDatosExtras()
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            If Not Me.Modal Then Me.Dispose(True)
        Catch ex As Exception
            MessageBox.Show("Button1_Click : " & ex.Message)
        End Try
    End Sub

	''' <summary>
	''' Builds one row of controls per table column and binds each one to dtEXTRAS.
	''' </summary>
	Private Sub SetCamposDatosExtras()
		Dim Col As DataColumn
		Dim lbl As Label
		Dim txt As TextBox
		Dim cboBoolean As ComboBox
		Dim dtpFecha As DateTimePicker
		' Labels sit at x 24 and inputs at x 224, with inputs 3 px above their label, and both
		' move down 24 per field; for example, the third field has its label at y 64 and its input
		' at y 61.
		Dim PosX As Int32 = 24
		Dim PosY As Int32 = 16
		Dim PosXInput As Int32 = 224
		Dim PosYInput As Int32 = 13

		Try
		mEXTRAS = New CLS_DATOsEXTRAS
		dtEXTRAS = mEXTRAS.LoadDatosExtras(mTRABAJADOR.Clave.Trim, _cveempresa.Trim)
		If Not dtEXTRAS Is Nothing Then
			For Each Col In dtEXTRAS.Columns
			' CLAVE_TRABAJADOR is not shown because Button1_Click sets it from the worker.
			If Col.ColumnName.ToString.Trim <> "ID" And Col.ColumnName.ToString.Trim <> "CLAVE_TRABAJADOR" Then
				lbl = New Label
				' For example, a column FECHA_ALTA becomes the label text "FECHA ALTA".
				lbl.Text = Replace(Col.ColumnName, "_", " ")
				lbl.Width = 176
                lbl.Location = New Point(PosX, PosY)
                Me.pnlDatos.Controls.Add(lbl)
                Select Case Col.DataType.ToString
                    Case "System.Decimal"
                        txt = New TextBox
                        txt.AccessibleDescription = "Decimal"
                        txt.TextAlign = HorizontalAlignment.Right
                        txt.Location = New Point(PosXInput, PosYInput)
                        txt.Tag = Col.ColumnName
                        txt.DataBindings.Add("Text", dtEXTRAS, Col.ColumnName)
                        Me.pnlDatos.Controls.Add(txt)
                        ' An empty bound value, for example when the table has no rows, is shown
                        ' as "0".
                        If txt.Text.Trim = "" Then txt.Text = "0"

                    Case "System.String"
                        txt = New TextBox
                        txt.AccessibleDescription = "String"
                        txt.TextAlign = HorizontalAlignment.Left
                        txt.Location = New Point(PosXInput, PosYInput)
                        txt.Tag = Col.ColumnName
                        txt.DataBindings.Add("Text", dtEXTRAS, Col.ColumnName)
                        Me.pnlDatos.Controls.Add(txt)
                        ' The comparison is case-sensitive, so only a column named exactly
                        ' clave_empresa is filled and locked.
                        If Col.ColumnName.ToString.Trim = "clave_empresa" Then
                            txt.Text = _cveempresa.Trim
                            txt.ReadOnly = True
                        End If

                    Case "System.Boolean"
                        cboBoolean = New ComboBox
                        cboBoolean.AccessibleDescription = "Boolean"
                        cboBoolean.DropDownStyle = ComboBoxStyle.DropDownList
                        cboBoolean.Items.Add("NO")
                        cboBoolean.Items.Add("SI")
                        cboBoolean.Width = 48
                        ' The default is NO; the binding added below replaces it with the column's
                        ' value when a row exists.
                        cboBoolean.SelectedIndex = 0
                        cboBoolean.Location = New Point(PosXInput, PosYInput)
                        cboBoolean.Tag = Col.ColumnName
                        cboBoolean.DataBindings.Add("SelectedIndex", dtEXTRAS, Col.ColumnName)
                        Me.pnlDatos.Controls.Add(cboBoolean)

                    Case "System.DateTime"
                        dtpFecha = New DateTimePicker
                        dtpFecha.AccessibleDescription = "DateTime"
                        dtpFecha.Format = DateTimePickerFormat.Short
                        dtpFecha.Width = 100
                        dtpFecha.Location = New Point(PosXInput, PosYInput)
                        dtpFecha.Tag = Col.ColumnName
                        dtpFecha.DataBindings.Add("Value", dtEXTRAS, Col.ColumnName)
                        Me.pnlDatos.Controls.Add(dtpFecha)

                End Select

                ' Only shown columns advance the layout, so the skipped columns leave no gaps.
                PosY += 24
                PosYInput += 24
            End If
			Next
		End If
        Catch ex As Exception
        	MessageBox.Show("SetCamposDatosExtras : " & ex.Message)
        End Try
    End Sub

	''' <summary>
	''' Closes without saving and disposes the form only when it was not shown modally.
	''' </summary>
	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
		If Not Me.Modal Then Me.Dispose(True)
	End Sub

    ''' <summary>
    ''' Runs the procedure with trimmed keys and reads no result; any error is shown in a message
    ''' box and does not stop Load.
    ''' </summary>
    Public Sub VerificaTrabajadorExtras(ByVal CveEmp As String, ByVal CveTrab As String)
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cm As System.Data.SqlClient.SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_VerificaExisteTrabajadorDatosExtras_"
            cm.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cm.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("VerificaTrabajadorExtras : " & ex.Message)
        Finally
            ' The connection is closed and then disposed whether or not the call failed.
            If Not cn Is Nothing Then cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Sub

End Class
End Namespace
