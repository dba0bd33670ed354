' Lists the minimum salary catalog in a read-only grid and lets the user add, edit, delete and
' export its records. On load the form builds the grid's column styles and then fills the grid
' through TomaCatalogo, which enables Edit, Delete and Export when rows exist and disables them
' otherwise. Edit and delete first call TomaValor to copy the grid's current row into private
' fields. Add and edit open NC860011 as a modal dialog with an operation code and record id, and
' then reload the catalog. Deletion asks for confirmation, deletes by id and writes an audit entry
' from the copied fields, while export copies the grid into a new Excel workbook through
' late-bound COM.
Option Explicit On

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC860010

	Public Sub New()
		MyBase.New()

		'El Diseñador de Windows Forms requiere esta llamada.
		InitializeComponent()

		'Agregar cualquier inicialización después de la llamada a InitializeComponent()

	End Sub

	''' <summary>
	''' Holds the table last returned by TomaCatalogo, which is also bound to the grid.
	''' </summary>
	Private dtSALMIN As New DataTable
	''' <summary>
	''' Becomes True only when the load handler finishes both setup steps without an exception.
	''' </summary>
	Private lcontinua As Boolean = False
	''' <summary>
	''' TomaValor fills this key and the date and salary fields below from the current grid row, and
	''' the edit and delete handlers read them.
	''' </summary>
	Private _RegID As Integer
	''' <summary>
	''' Holds the code given to NC860011: "A" for add and "E" for edit; the delete handler sets "B"
	''' but uses it only locally.
	''' </summary>
	Private Operacion As String
	Private _descripcionBITA As String
	Private _fecha As Date
	Private _Salario_A As String
	Private _Salario_B As String
	Private _Salario_C As String
	Private _Salario_Tope As String

	Private Sub NC860010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			Me.Show()
			SetTableStyle_()
			SetCatalogosGenerales()
			lcontinua = True
		Catch ex As Exception
			MessageBox.Show("NC860010_Load : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Disposing the form closes it and releases its controls.
	''' </summary>
	Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
		Dispose(True)
	End Sub

	Private Sub SetCatalogosGenerales()

		TomaCatalogo()

	End Sub

	''' <summary>
	''' Reloads the catalog with argument 0. A null or empty result disables and unbinds the grid,
	''' so Edit, Delete and Export cannot act on a row that does not exist.
	''' </summary>
	Private Sub TomaCatalogo()
		Try
			Me.dtSALMIN = CLS_GENERAL.GetCatSalarioMinimo(0)
			If Not dtSALMIN Is Nothing AndAlso dtSALMIN.Rows.Count > 0 Then
				dgDatos.Enabled = True
				dgDatos.DataSource = dtSALMIN
				dgDatos.Select(0)
			Else
				dgDatos.Enabled = False
				dgDatos.DataSource = Nothing
			End If
			btnEditar.Enabled = CType(IIf(Not dtSALMIN Is Nothing AndAlso dtSALMIN.Rows.Count > 0, True, False), Boolean)
			btnBorrar.Enabled = CType(IIf(Not dtSALMIN Is Nothing AndAlso dtSALMIN.Rows.Count > 0, True, False), Boolean)
			btnExcel.Enabled = CType(IIf(Not dtSALMIN Is Nothing AndAlso dtSALMIN.Rows.Count > 0, True, False), Boolean)
		Catch ex As Exception
			MessageBox.Show("TomaCatalogo : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Appends columns to the grid's first existing table style. If TableStyles(0) is absent, the
	''' exception is shown in a message box and no columns are added.
	''' </summary>
	Private Sub SetTableStyle_()
		Try
			dgDatos.AllowNavigation = True
			Dim oblauxiliar As DataGridTableStyle = dgDatos.TableStyles(0)
			Dim obbcolumna As DataGridTextBoxColumn
			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "CVE_ENC"
			obbcolumna.HeaderText = "CVE_ENC"
			obbcolumna.Alignment = HorizontalAlignment.Left
			' Width 0 hides the record key while keeping it in the bound row, where TomaValor
			' reads it as the id.
			obbcolumna.Width = 0
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "FECHA"
			obbcolumna.HeaderText = "Fecha"
			obbcolumna.Alignment = HorizontalAlignment.Left
			obbcolumna.Format = "dd/MM/yyyy"
			obbcolumna.Width = 90
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "SALARIO_A"
			obbcolumna.HeaderText = "Zona A"
			obbcolumna.Alignment = HorizontalAlignment.Right
			' This pattern shows 1234.5 as 1,234.50.
			obbcolumna.Format = "#,###,##0.00"
			obbcolumna.Width = 80
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "SALARIO_B"
			obbcolumna.HeaderText = "Zona B"
			obbcolumna.Alignment = HorizontalAlignment.Right
			obbcolumna.Format = "#,###,##0.00"
			obbcolumna.Width = 80
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "SALARIO_C"
			obbcolumna.HeaderText = "Zona C"
			obbcolumna.Alignment = HorizontalAlignment.Right
			obbcolumna.Format = "#,###,##0.00"
			obbcolumna.Width = 80
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "SALARIO_TOPE"
			obbcolumna.HeaderText = "Tope"
			obbcolumna.Alignment = HorizontalAlignment.Right
			obbcolumna.Format = "#,###,##0.00"
			obbcolumna.Width = 80
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			' ZONAF is shown and exported but is neither copied by TomaValor nor written into the
			' deletion audit text.
			obbcolumna = New DataGridTextBoxColumn
			obbcolumna.MappingName = "ZONAF"
			obbcolumna.HeaderText = "Fronterizo"
			obbcolumna.Alignment = HorizontalAlignment.Right
			obbcolumna.Format = "#,###,##0.00"
			obbcolumna.Width = 80
			obbcolumna.NullText = ""
			oblauxiliar.GridColumnStyles.Add(obbcolumna)

			' Read-only so that changes are made only through the NC860011 dialog.
			oblauxiliar.ReadOnly = True
		Catch ex As Exception
			MessageBox.Show("SetTableStyle_ : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Reads the row at the binding manager's current position. On an empty grid the fields keep
	''' their previous values, and a DBNull in any column makes a conversion throw, which is then
	''' shown in a message box.
	''' </summary>
	Private Sub TomaValor()
		Try
			Dim dtMoneda As DataTable = CType(dgDatos.DataSource, DataTable)
			If Not dtMoneda Is Nothing AndAlso dtMoneda.Rows.Count > 0 Then
				Dim dtrFila As DataRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
				_RegID = CInt(dtrFila("CVE_ENC"))
				_fecha = CDate(dtrFila("FECHA"))
				_Salario_A = CStr(dtrFila("SALARIO_A"))
				_Salario_B = CStr(dtrFila("SALARIO_B"))
				_Salario_C = CStr(dtrFila("SALARIO_C"))
				_Salario_Tope = CStr(dtrFila("SALARIO_TOPE"))
			End If
		Catch ex As Exception
			MessageBox.Show("TomaValor : " & ex.Message)
		End Try
	End Sub

	Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
		Operacion = "A"
		' RegID 0 is passed because a new record has no key yet, and the catalog is reloaded after
		' the dialog closes.
		Dim SalarioForma As New NC860011()
		SalarioForma.Operacion = Operacion.Trim
		SalarioForma.RegID = 0
		SalarioForma.ShowDialog()
		SalarioForma.Dispose()
		TomaCatalogo()
	End Sub

	''' <summary>
	''' Also runs on a grid double-click, and passes the key that TomaValor just captured.
	''' </summary>
	Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
		TomaValor()
		Operacion = "E"
		Dim SalarioForma As New NC860011()
		SalarioForma.Operacion = Operacion.Trim
		SalarioForma.RegID = _RegID
		SalarioForma.ShowDialog()
		SalarioForma.Dispose()
		TomaCatalogo()
	End Sub

	Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
		Try
			TomaValor()
			Operacion = "B"
			' Button2 (No) is the default, so pressing Enter does not delete.
			Dim Ans As DialogResult = MessageBox.Show("Desea Borrar El Registro de Salario Minimo", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
			If Ans = DialogResult.Yes Then
				CLS_GENERAL.BorraCatSalarioMinimo(_RegID)
				' The text is built from values captured before the deletion, for example "Salario
				' Minimo, Operacion: BORRAR  Fecha : …, Salario A : 80.04, …".
				_descripcionBITA = "Salario Minimo, " & "Operacion: " & "BORRAR "
				_descripcionBITA &= " Fecha : " & _fecha.ToShortDateString
				_descripcionBITA &= ", Salario A : " & _Salario_A.Trim
				_descripcionBITA &= ", Salario B : " & _Salario_B.Trim
				_descripcionBITA &= ", Salario C : " & _Salario_C.Trim
				_descripcionBITA &= ", Salario Tope : " & _Salario_Tope.Trim
				CreaBitacora()
			End If
			' Runs whether or not the user confirmed, and clears the selection before the grid is
			' rebound.
			dgDatos.UnSelect(dgDatos.CurrentRowIndex)
			TomaCatalogo()
		Catch ex As Exception
			MessageBox.Show("btnBorrar_Click  : " + ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Moves the current cell to column 0 of the current row and selects that whole row, so
	''' clicking any cell highlights the full record.
	''' </summary>
	Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
		Dim StDGC As DataGridCell
		StDGC.RowNumber = dgDatos.CurrentRowIndex
		StDGC.ColumnNumber = 0
		dgDatos.CurrentCell = StDGC
		dgDatos.Select(StDGC.RowNumber)
	End Sub

	''' <summary>
	''' Writes one audit record. The description is cut to its first 2000 characters, the date has
	''' no time part, the time is 24-hour (for example 14:05:09), and the executable path is joined
	''' with the form name.
	''' </summary>
	Private Sub CreaBitacora()
		Try
			Dim BitacoraUsuarios As New CLS_PARAMETROS
			_descripcionBITA = Mid(_descripcionBITA, 1, 2000)
			BitacoraUsuarios.Bita_Fecha = CDate(Now.Date)
			BitacoraUsuarios.Bita_Hora = Format(Date.Now, "HH:mm:ss")
			BitacoraUsuarios.Bita_Usuario = gUSUARIO.Login.Trim
			BitacoraUsuarios.Bita_Ejecuta = Application.ExecutablePath & "   " & "forma : " & Me.Name
			BitacoraUsuarios.Bita_Descripcion = _descripcionBITA
			BitacoraUsuarios.Bita_NombrePc = CStr(Environ("COMPUTERNAME"))
			BitacoraUsuarios.InsertBitacoraUsuarios()
		Catch ex As Exception
			MessageBox.Show("CreaBitacora : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Disables the four action buttons while the export blocks this thread, then turns all four
	''' back on.
	''' </summary>
	Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
		btnNuevo.Enabled = False
		btnEditar.Enabled = False
		btnBorrar.Enabled = False
		btnCerrar.Enabled = False
		ExportaDataGridToExcel(dgDatos)
		btnNuevo.Enabled = True
		btnEditar.Enabled = True
		btnBorrar.Enabled = True
		btnCerrar.Enabled = True
	End Sub

	''' <summary>
	''' Column captions and mapping names come from the first table style, and the arrays hold at
	''' most 201 entries (indexes 0 to 200). Captions go to sheet row 1 and data rows start at row
	''' 2, so the hidden CVE_ENC column is exported as well.
	''' </summary>
	Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
		Dim xlApp As Object = Nothing
		Dim CulturaOriginal As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
		Dim pos_x As Integer = 1
		Dim pos_y As Integer
		Dim cols As Integer
		Dim NomaCol(200) As String
		Dim nommapeocol(200) As String
		Dim i As Integer
		Dim Col As String
		Try
			If Datos.DataSource Is Nothing Then
				MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Exit Sub
			Else
				MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
			End If
			pos_x = 1
			i = 0
			cols = 0
			If Not Datos.TableStyles(0) Is Nothing Then
				Dim tableStyle As DataGridTableStyle = Datos.TableStyles(0)
				For Each estiloColumna As DataGridColumnStyle In tableStyle.GridColumnStyles
					NomaCol(cols) = estiloColumna.HeaderText
					nommapeocol(cols) = estiloColumna.MappingName
					cols = cols + 1
				Next
			End If
			' Late binding makes Excel's presence a run-time requirement, and a failure here is
			' reported by the catch block.
			xlApp = CreateObject("Excel.Application")
			' This thread formats and parses under en-US while the export runs.
			Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
			With xlApp
				.SheetsInNewWorkbook = 1
				.Workbooks.Add()
				.Worksheets(1).Select()
				For i = 0 To cols - 1
					Col = NomaCol(i)
					.Cells(pos_x, i + 1).Value = Col
				Next i
				pos_x = pos_x + 1
				For Each dtrDataRow As DataRow In CType(Datos.DataSource, DataTable).Rows
					i = 1
					For i = 0 To cols - 1
						' Values are read from the bound DataTable by mapping name, not from the
						' grid display, so the grid's number and date formats do not apply.
						.Cells(pos_x, i + 1).Value = dtrDataRow(nommapeocol(i).Trim)
					Next
					pos_x = pos_x + 1
				Next
				xlApp.Visible = True
			End With
		Catch ex As Exception
			MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
		Finally
			' Restores the thread's culture and releases the COM reference whether or not the
			' export failed; on success, Excel stays open and visible for the user.
			Threading.Thread.CurrentThread.CurrentCulture = CulturaOriginal
			If xlApp IsNot Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
			End If
		End Try
	End Sub
End Class
End Namespace
