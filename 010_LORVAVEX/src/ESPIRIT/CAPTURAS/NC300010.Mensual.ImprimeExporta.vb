' Manages the monthly totals of one worker on a form: twelve month amounts per concept can be
' edited, added, saved and deleted, and the totals can be printed or exported to Excel. Edit and
' Add lock the grid, shrink it from 352 to 264, lock the worker key and year, and bring the
' save/cancel panel forward. Save and Cancel restore height 352, the first button panel and the
' locked controls. Save and Delete call mGENERAL with year, worker key, concept key and the
' trimmed FiltroEmpresa, then reload the grid with GetAcumuladosMensual_. The shared flag
' lContinua turns off concept validation on lost focus while the lookup help is open.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
	Partial Public Class NC300010
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Copies the selected grid row into the text boxes. The concept key stays disabled, so
		''' Save takes the update branch for this row. With no table or no rows the boxes keep what
		''' they held, but the panels still switch.
		''' </summary>
		Private Sub btnEditarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarMensual.Click
			Me.dgMensual.Enabled = False
			Me.dgMensual.Height = 264
			Me.txtClaveMensual.Enabled = False
			Me.txtConceptoMensual.Enabled = False
			Me.txtClaveMensual.BackColor = Color.White
			Me.txtConceptoMensual.BackColor = Color.White
			Me.txtClave.Enabled = False
			Me.txtAnio.Enabled = False
			Me.txtClave.BackColor = Color.White
			Me.txtAnio.BackColor = Color.White

			Try
				Dim DataTable1 As DataTable
				DataTable1 = CType(dgMensual.DataSource, DataTable)

				If Not DataTable1 Is Nothing Then
					If DataTable1.Rows.Count > 0 Then
						Dim DataRow1 As DataRow
						' The BindingContext's Current gives the row under the grid cursor, not
						' always the first row. The cast to DataRowView needs the data source to
						' be a DataTable.
						DataRow1 = CType(Me.dgMensual.BindingContext(Me.dgMensual.DataSource, Me.dgMensual.DataMember).Current, DataRowView).Row
						Me.txtClaveMensual.Text = DataRow1.Item("CLAVE_CONCEPTO")
						Me.txtConceptoMensual.Text = DataRow1.Item("descripcion")
						Me.txtEnero.Text = DataRow1.Item("enero")
						Me.txtFebrero.Text = DataRow1.Item("febrero")
						Me.txtMarzo.Text = DataRow1.Item("marzo")
						Me.txtAbril.Text = DataRow1.Item("abril")
						Me.txtMayo.Text = DataRow1.Item("mayo")
						Me.txtJunio.Text = DataRow1.Item("junio")
						Me.txtJulio.Text = DataRow1.Item("julio")
						Me.txtAgosto.Text = DataRow1.Item("agosto")
						Me.txtSeptiembre.Text = DataRow1.Item("septiembre")
						Me.txtOctubre.Text = DataRow1.Item("octubre")
						Me.txtNoviembre.Text = DataRow1.Item("noviembre")
						Me.txtDiciembre.Text = DataRow1.Item("diciembre")
					End If
				End If

				pnlbotonesM2.BringToFront()
				Me.txtEnero.Focus()

			Catch ex As Exception
				MessageBox.Show("btnEditarMensual_Click : " + ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Restores the layout without reloading, so edited text stays in the boxes until the next
		''' Edit, Add or reload.
		''' </summary>
		Private Sub btnCancelarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarMensual.Click
			Me.dgMensual.Height = 352
			pnlbotonesM1.BringToFront()
			Me.dgMensual.Enabled = True
			Me.txtClave.Enabled = True
			Me.txtAnio.Enabled = True
		End Sub

		Private Sub btnGrabarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabarMensual.Click
			' Only the concept key is trimmed. A month holding just spaces gets past this check
			' and then fails in CDbl, where the Catch below reports it.
			If Me.txtClaveMensual.Text.Trim = "" Or Me.txtEnero.Text = "" Or Me.txtFebrero.Text = "" Or Me.txtMarzo.Text = "" Or Me.txtAbril.Text = "" Or
			Me.txtMayo.Text = "" Or Me.txtJunio.Text = "" Or Me.txtJulio.Text = "" Or Me.txtAgosto.Text = "" Or
			Me.txtSeptiembre.Text = "" Or Me.txtOctubre.Text = "" Or Me.txtNoviembre.Text = "" Or Me.txtDiciembre.Text = "" Then

				MessageBox.Show("No se Aceptan Campos en Blanco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Exit Sub
			End If

			' A disabled key means edit mode, which updates the row. An enabled key comes from
			' btnAgregarMensual_Click and inserts a new row. Text that is not a number is shown as
			' an error and nothing is saved.
			Try
			If Me.txtClaveMensual.Enabled = False Then
				' Both calls take the same argument order: year, worker key, concept key, January
				' to December, and company filter.
				mGENERAL.UpdateAcumuladoMensualTrabajador(Me.txtAnio.Text, Me.txtClave.Text, Me.txtClaveMensual.Text,
															CDbl(Me.txtEnero.Text), CDbl(Me.txtFebrero.Text), CDbl(Me.txtMarzo.Text),
															CDbl(Me.txtAbril.Text), CDbl(Me.txtMayo.Text), CDbl(Me.txtJunio.Text),
															CDbl(Me.txtJulio.Text), CDbl(Me.txtAgosto.Text), CDbl(Me.txtSeptiembre.Text),
															CDbl(Me.txtOctubre.Text), CDbl(Me.txtNoviembre.Text), CDbl(Me.txtDiciembre.Text), FiltroEmpresa.Trim) ''funcion en el cls_General

				MessageBox.Show("Acumulado Actualizado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
				' Reloads with the current operation index so the grid shows the saved values. The
				' next lines match Cancel.
				GetAcumuladosMensual_(Me.txtClave.Text, Me.cmbOperacion.SelectedIndex)
				Me.dgMensual.Height = 352
				pnlbotonesM1.BringToFront()
				Me.dgMensual.Enabled = True
				Me.txtClave.Enabled = True
				Me.txtAnio.Enabled = True
			Else
				mGENERAL.InsertAcumuladoMensualTrabajador(Me.txtAnio.Text, Me.txtClave.Text, Me.txtClaveMensual.Text,
															CDbl(Me.txtEnero.Text), CDbl(Me.txtFebrero.Text), CDbl(Me.txtMarzo.Text),
															CDbl(Me.txtAbril.Text), CDbl(Me.txtMayo.Text), CDbl(Me.txtJunio.Text),
															CDbl(Me.txtJulio.Text), CDbl(Me.txtAgosto.Text), CDbl(Me.txtSeptiembre.Text),
															CDbl(Me.txtOctubre.Text), CDbl(Me.txtNoviembre.Text), CDbl(Me.txtDiciembre.Text), FiltroEmpresa.Trim) ''funcion en el cls_General

				MessageBox.Show("Acumulado Agregado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

				GetAcumuladosMensual_(Me.txtClave.Text, Me.cmbOperacion.SelectedIndex)
				Me.dgMensual.Height = 352
				pnlbotonesM1.BringToFront()
				Me.dgMensual.Enabled = True
				Me.txtClave.Enabled = True
				Me.txtAnio.Enabled = True
			End If
			Catch ex As Exception
				MessageBox.Show("btnGrabarMensual_Click : " + ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Starts a new row. The key box is enabled so Save inserts, the description stays
		''' read-only, and the months are set to 0.
		''' </summary>
		Private Sub btnAgregarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarMensual.Click
			Me.dgMensual.Enabled = False
			Me.dgMensual.Height = 264
			Me.txtClaveMensual.Text = ""
			Me.txtConceptoMensual.Text = ""
			Me.txtClaveMensual.Enabled = True
			Me.txtConceptoMensual.Enabled = False
			Me.txtConceptoMensual.BackColor = Color.White
			Me.txtClave.Enabled = False
			Me.txtAnio.Enabled = False
			Me.txtClave.BackColor = Color.White
			Me.txtAnio.BackColor = Color.White
			pnlbotonesM2.BringToFront()

			' The Integer 0 becomes the text "0", so an untouched month still passes Save's blank
			' check and saves as zero.
			Me.txtEnero.Text = 0
			Me.txtFebrero.Text = 0
			Me.txtMarzo.Text = 0
			Me.txtAbril.Text = 0
			Me.txtMayo.Text = 0
			Me.txtJunio.Text = 0
			Me.txtJulio.Text = 0
			Me.txtAgosto.Text = 0
			Me.txtSeptiembre.Text = 0
			Me.txtOctubre.Text = 0
			Me.txtNoviembre.Text = 0
			Me.txtDiciembre.Text = 0

			Me.txtClaveMensual.Focus()
		End Sub

		''' <summary>
		''' Opens the F4 help over dtCATALOGO, starting from the typed key. A chosen row sets only
		''' the trimmed key. The description is filled by the lost-focus lookup once lContinua is
		''' True again.
		''' </summary>
		Private Sub ayudaConceptosMensual_()
			Try
				Dim DataRow1 As DataRow
				DataRow1 = Funciones.ayudaF4_(dtCATALOGO, Me.txtClaveMensual.Text, "Ayuda de conpetos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "")
				If Not DataRow1 Is Nothing Then
					Me.txtClaveMensual.Text = Trim(DataRow1.Item("CLAVE_CONCEPTO"))
				End If

			Catch ex As Exception
				MessageBox.Show("ayudaConceptosMensual_ : " + ex.Message)
			End Try
		End Sub

		Private Sub txtClaveMensual_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveMensual.DoubleClick
			' lContinua is False while the help window takes focus, so LostFocus does not check a
			' half-typed key.
			lContinua = False
			ayudaConceptosMensual_()
			lContinua = True
		End Sub

		Private Sub txtClaveMensual_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveMensual.KeyDown
			If e.KeyCode = Keys.F4 Then
				lContinua = False
				ayudaConceptosMensual_()
				lContinua = True
			End If
		End Sub

		''' <summary>
		''' Checks the typed concept against dtCATALOGO. If it matches, the key is set to the
		''' catalogue's trimmed value, the description is filled and focus moves to January. If not,
		''' the boxes are cleared and focus goes back. An empty key is skipped.
		''' </summary>
		Private Sub txtClaveMensual_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveMensual.LostFocus
			Try
				If lContinua Then
					If Me.txtClaveMensual.Text.Trim <> String.Empty Then
						Dim DataRows() As DataRow
						' Quotes are doubled for the Select expression. For example O'1 becomes
						' CLAVE_CONCEPTO='O''1'. Only the first match is used.
						DataRows = Me.dtCATALOGO.Select("CLAVE_CONCEPTO='" + Replace(Me.txtClaveMensual.Text, "'", "''") + "'")
						If DataRows.Length > 0 Then
							Dim DataRow1 As DataRow
							DataRow1 = DataRows(0)
							Me.txtClaveMensual.Text = Trim(DataRow1.Item("CLAVE_CONCEPTO"))
							Me.txtConceptoMensual.Text = DataRow1.Item("descripcion")
							Me.txtEnero.Focus()
						Else
							MessageBox.Show("Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
							Me.txtClaveMensual.Text = ""
							Me.txtConceptoMensual.Text = ""
							Me.txtClaveMensual.Focus()
						End If
					End If
				End If

			Catch ex As Exception
				MessageBox.Show("txtClaveMensual_LostFocus : " + ex.Message)
			End Try
		End Sub

		Private Sub txtClaveMensual_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveMensual.GotFocus
		End Sub

		''' <summary>
		''' Deletes the concept of the current grid row after a Yes answer. RTrim only tidies the
		''' prompt text; the untrimmed key goes to DeleteAcumuladoMensualTrabajador.
		''' </summary>
		Private Sub btnBorrarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarMensual.Click
			Try
			Dim DataRow1 As DataRow
			DataRow1 = CType(Me.dgMensual.BindingContext(Me.dgMensual.DataSource, Me.dgMensual.DataMember).Current, DataRowView).Row
			If MessageBox.Show("¿Desea Eliminar el Concepto : " + RTrim(DataRow1.Item("CLAVE_CONCEPTO")) + " del Acumulado Mensual del Trabajador? ", "Seleccione una opción",
				MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
				mGENERAL.DeleteAcumuladoMensualTrabajador(Me.txtAnio.Text, Me.txtClave.Text, CStr(DataRow1.Item("CLAVE_CONCEPTO")), FiltroEmpresa.Trim)

				MessageBox.Show("Acumulado Eliminado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
				GetAcumuladosMensual_(Me.txtClave.Text, Me.cmbOperacion.SelectedIndex)
			End If
			Catch ex As Exception
				MessageBox.Show("btnBorrarMensual_Click : " + ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Prints the report for the worker and year in the header boxes, using the selected
		''' operation index. ReporteLogon runs before the report is set as the viewer's source. The
		''' viewer is modal, so the viewer and the report are disposed only after it closes.
		''' </summary>
		Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
			Dim reporte As New NC300011_R2()
			reporte.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim())
			' CInt throws if the year is not a whole number, and there is no Try here.
			reporte.SetParameterValue("@EJERCICIO", CInt(Me.txtAnio.Text.Trim))
			' The key is sent inside single quotes. For example 00123 becomes '00123'.
			reporte.SetParameterValue("@CLAVE_TRABAJADOR", "'" + Me.txtClave.Text.Trim + "'")
			reporte.SetParameterValue("@MOSTRAR", "D")
			reporte.SetParameterValue("@SOLO_DIFERENCIAS", "NO")
			reporte.SetParameterValue("@AGRUPARPOR", "General")
			reporte.SetParameterValue("@Operacion", Me.cmbOperacion.SelectedIndex)
			Dim reportes As New CR_VISOR
			reportes.ReporteLogon(reporte)
			reportes.crvVisor.ReportSource = reporte
			reportes.ShowDialog()
			reportes.Dispose()
			reporte.Close()
			reporte.Dispose()
		End Sub

		Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
			ExportaAcumuladosToExcel(dgAnual, dgBimestral, dgMensual)
		End Sub

		''' <summary>
		''' Writes one DataGrid to a new, visible Excel workbook through late-bound COM. Row 1 holds
		''' the headers and each data row follows from row 2. Columns come from the first table
		''' style, and any column whose header is "ID" is skipped.
		''' </summary>
		Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
			Try
				If Datos.DataSource Is Nothing Then
					MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Exit Sub
				End If

				Dim DataRow As DataRow
				Dim i As Integer
				Dim Fila As Integer = 1
				i = 0
				Dim Columnas As Integer = 0
				' Both arrays hold 100 entries, indexes 0 to 99. A 101st non-ID column throws, and
				' the Catch reports it.
				Dim strMapingName(99) As String
				Dim strHeaderText(99) As String

				If Not (Datos.TableStyles(0) Is Nothing) Then
					Dim dgTabla As DataGridTableStyle
					dgTabla = Datos.TableStyles(0)
					' Columnas counts only the kept columns, so the header, the mapping name and
					' the Excel column stay aligned. For example, with headers ID, Clave, Enero,
					' Clave goes to column 1 and Enero to column 2.
					For Each Columna As DataGridColumnStyle In dgTabla.GridColumnStyles
						If Columna.HeaderText.Trim <> "ID" Then
							strHeaderText(Columnas) = Columna.HeaderText
							strMapingName(Columnas) = Columna.MappingName
							Columnas = Columnas + 1
						End If
					Next
				End If

				Dim oApp As Object
				oApp = CreateObject("Excel.Application")
				' The thread culture is set to en-US before the Excel calls and is never set back,
				' so it stays en-US for later code on this thread.
				System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

				With oApp
					.SheetsInNewWorkbook = 1
					.Workbooks.Add()
					.Worksheets(1).Select()
					oApp.Visible = True

					For i = 0 To Columnas - 1
						' Excel cells are 1-based, hence i + 1.
						.Cells(Fila, i + 1).Value = strHeaderText(i)
					Next
					Fila = Fila + 1

					' Needs DataSource to be a DataTable. Values are read by mapping name, not by
					' grid position.
					For Each DataRow In CType(Datos.DataSource, DataTable).Rows
						i = 1
						For i = 0 To Columnas - 1
							If strMapingName(i).Trim <> "ID" Then
								.Cells(Fila, i + 1).Value = DataRow.Item(strMapingName(i))
							End If
						Next
						Fila = Fila + 1
					Next
				End With

				' Only the .NET reference is released. Excel stays open with the workbook for the
				' user.
				If System.Runtime.InteropServices.Marshal.IsComObject(oApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)

			Catch ex As Exception
				MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
			End Try
		End Sub

	End Class
End Namespace
