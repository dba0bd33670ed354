' Builds a branch catalog in memory from a spreadsheet and lays out the grid that shows it.
' CatSucursales defines the shared table dt (28 columns) and one matching TableStyle1 column style
' per field. Cargar_Sucursales reads the first sheet of the file named in txtarchivo and copies
' each non-blank row into dt by column position. It then hands the filled table to verleidos.
' CatSucursales must run before any load, because the load writes by column name and fails on the
' first assignment if dt has no columns.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.ClientLayer
Imports nsLibreriaVBNET.nsWinMetodos
Imports System.Drawing.Printing
Imports LORVAVEX.Replicador
Imports LORVAVEX.ConsoftPresentation

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the schema of dt from scratch, so calling it again is allowed and discards whatever
    ''' rows were loaded before.
    ''' </summary>
    Private Sub CatSucursales()
        ' Rows are removed before the columns so the table is empty when its schema is dropped and
        ' re-added below.
        dt.Clear()
        dt.Columns.Clear()
        ' Column order here matches the spreadsheet layout that Cargar_Sucursales expects: after
        ' the generated id, each later column takes the sheet column one position to its left
        ' (registro is sheet column 0, comman is sheet column 26).
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("registro", GetType(String))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_sucursal", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("calle", GetType(String))
        dt.Columns.Add("numero", GetType(String))
        dt.Columns.Add("colonia", GetType(String))
        dt.Columns.Add("poblacion", GetType(String))
        dt.Columns.Add("municipio", GetType(String))
        dt.Columns.Add("estado", GetType(String))
        dt.Columns.Add("cp", GetType(String))
        dt.Columns.Add("telefono1", GetType(String))
        dt.Columns.Add("telefono2", GetType(String))
        dt.Columns.Add("telefono3", GetType(String))
        dt.Columns.Add("nom_comercial", GetType(String))
        dt.Columns.Add("gerente", GetType(String))
        dt.Columns.Add("representante1", GetType(String))
        dt.Columns.Add("ocupacion1", GetType(String))
        dt.Columns.Add("representante2", GetType(String))
        dt.Columns.Add("ocupacion2", GetType(String))
        dt.Columns.Add("cta_contable", GetType(String))
        dt.Columns.Add("subcveempresa", GetType(String))
        dt.Columns.Add("formulario", GetType(String))
        ' The three Integer columns convert whatever the sheet cell holds on assignment, so a cell
        ' that cannot convert to a number makes the load stop at that column.
        dt.Columns.Add("recibonet", GetType(Integer))
        dt.Columns.Add("auditanet", GetType(Integer))
        dt.Columns.Add("guardata", GetType(Integer))
        dt.Columns.Add("comman", GetType(String))

        ' Styles are cleared first so repeated calls do not stack duplicate grid columns for the
        ' same mapping names.
        TableStyle1.GridColumnStyles.Clear()

        ' Each style is tied to a dt column through MappingName; the header text, the empty
        ' NullText and the pixel width only affect display.
        Dim Col0 As New DataGridTextBoxColumn
        Col0.HeaderText = "Id"
        Col0.NullText = ""
        Col0.Width = 25
        Col0.MappingName = "id"
        Col0.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col0)

        Dim Col1 As New DataGridTextBoxColumn
        Col1.HeaderText = "registro"
        Col1.NullText = ""
        Col1.Width = 50
        Col1.MappingName = "registro"
        Col1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col1)

        Dim Col2 As New DataGridTextBoxColumn
        Col2.HeaderText = "cve_empresa"
        Col2.NullText = ""
        ' cve_empresa is the one wide column at 180, while id gets 25 and registro 50; every other
        ' field shares the default 40.
        Col2.Width = 180
        Col2.MappingName = "cve_empresa"
        Col2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col2)

        Dim Col3_ As New DataGridTextBoxColumn
        Col3_.HeaderText = "cve_sucursal"
        Col3_.NullText = ""
        Col3_.Width = 40
        Col3_.MappingName = "cve_sucursal"
        Col3_.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col3_)

        Dim Col4 As New DataGridTextBoxColumn
        Col4.HeaderText = "nombre"
        Col4.NullText = ""
        Col4.Width = 40
        Col4.MappingName = "nombre"
        Col4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col4)

        Dim Col5 As New DataGridTextBoxColumn
        Col5.HeaderText = "calle"
        Col5.NullText = ""
        Col5.Width = 40
        Col5.MappingName = "calle"
        Col5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col5)

        Dim Col6 As New DataGridTextBoxColumn
        Col6.HeaderText = "numero"
        Col6.NullText = ""
        Col6.Width = 40
        Col6.MappingName = "numero"
        Col6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col6)

        Dim Col7 As New DataGridTextBoxColumn
        Col7.HeaderText = "colonia"
        Col7.NullText = ""
        Col7.Width = 40
        Col7.MappingName = "colonia"
        Col7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col7)

        Dim Col8 As New DataGridTextBoxColumn
        Col8.HeaderText = "poblacion"
        Col8.NullText = ""
        Col8.Width = 40
        Col8.MappingName = "poblacion"
        Col8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col8)

        Dim Col9 As New DataGridTextBoxColumn
        Col9.HeaderText = "municipio"
        Col9.NullText = ""
        Col9.Width = 40
        Col9.MappingName = "municipio"
        Col9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col9)

        Dim Col10 As New DataGridTextBoxColumn
        Col10.HeaderText = "estado"
        Col10.NullText = ""
        Col10.Width = 40
        Col10.MappingName = "estado"
        Col10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col10)

        Dim Col11 As New DataGridTextBoxColumn
        Col11.HeaderText = "cp"
        Col11.NullText = ""
        Col11.Width = 40
        Col11.MappingName = "cp"
        Col11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col11)

        Dim Col12 As New DataGridTextBoxColumn
        Col12.HeaderText = "telefono1"
        Col12.NullText = ""
        Col12.Width = 40
        Col12.MappingName = "telefono1"
        Col12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col12)

        Dim Col13 As New DataGridTextBoxColumn
        Col13.HeaderText = "telefono2"
        Col13.NullText = ""
        Col13.Width = 40
        Col13.MappingName = "telefono2"
        Col13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col13)

        Dim Col14 As New DataGridTextBoxColumn
        Col14.HeaderText = "telefono3"
        Col14.NullText = ""
        Col14.Width = 40
        Col14.MappingName = "telefono3"
        Col14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col14)

        Dim Col15 As New DataGridTextBoxColumn
        Col15.HeaderText = "nom_comercial"
        Col15.NullText = ""
        Col15.Width = 40
        Col15.MappingName = "nom_comercial"
        Col15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col15)

        Dim Col16 As New DataGridTextBoxColumn
        Col16.HeaderText = "gerente"
        Col16.NullText = ""
        Col16.Width = 40
        Col16.MappingName = "gerente"
        Col16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col16)

        Dim Col17 As New DataGridTextBoxColumn
        Col17.HeaderText = "representante1"
        Col17.NullText = ""
        Col17.Width = 40
        Col17.MappingName = "representante1"
        Col17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col17)

        Dim Col18 As New DataGridTextBoxColumn
        Col18.HeaderText = "ocupacion1"
        Col18.NullText = ""
        Col18.Width = 40
        Col18.MappingName = "ocupacion1"
        Col18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col18)

        Dim Col19 As New DataGridTextBoxColumn
        Col19.HeaderText = "representante2"
        Col19.NullText = ""
        Col19.Width = 40
        Col19.MappingName = "representante2"
        Col19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col19)

        Dim Col20 As New DataGridTextBoxColumn
        Col20.HeaderText = "ocupacion2"
        Col20.NullText = ""
        Col20.Width = 40
        Col20.MappingName = "ocupacion2"
        Col20.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col20)

        Dim Col21 As New DataGridTextBoxColumn
        Col21.HeaderText = "cta_contable"
        Col21.NullText = ""
        Col21.Width = 40
        Col21.MappingName = "cta_contable"
        Col21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col21)

        Dim Col22 As New DataGridTextBoxColumn
        Col22.HeaderText = "subcveempresa"
        Col22.NullText = ""
        Col22.Width = 40
        Col22.MappingName = "subcveempresa"
        Col22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col22)

        Dim Col23 As New DataGridTextBoxColumn
        Col23.HeaderText = "formulario"
        Col23.NullText = ""
        Col23.Width = 40
        Col23.MappingName = "formulario"
        Col23.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col23)

        Dim Col24 As New DataGridTextBoxColumn
        Col24.HeaderText = "recibonet"
        Col24.NullText = ""
        Col24.Width = 40
        Col24.MappingName = "recibonet"
        Col24.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col24)

        Dim Col25 As New DataGridTextBoxColumn
        Col25.HeaderText = "auditanet"
        Col25.NullText = ""
        Col25.Width = 40
        Col25.MappingName = "auditanet"
        Col25.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col25)

        Dim Col26 As New DataGridTextBoxColumn
        Col26.HeaderText = "guardata"
        Col26.NullText = ""
        Col26.Width = 40
        Col26.MappingName = "guardata"
        Col26.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col26)

        Dim Col27 As New DataGridTextBoxColumn
        Col27.HeaderText = "comman"
        Col27.NullText = ""
        Col27.Width = 40
        Col27.MappingName = "comman"
        Col27.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Col27)

    End Sub

#Region "CATALOGO DE SUCURSALES"
    ''' <summary>
    ''' Loads the spreadsheet into dt, numbering accepted rows from 1 in the id column, and reports
    ''' where a failure happened using the row counter _linea and the column marker _cmp.
    ''' </summary>
    Private Sub Cargar_Sucursales()
        Dim row As DataRow, rowAdd As DataRow
        ' With no file name entered, nothing happens and dt keeps its current rows.
        If Not txtarchivo.Text.Trim = String.Empty Then
            Try
                lblcargando.Visible = True
                ' Lets the form repaint so the loading label shows before the blocking file read
                ' starts.
                Application.DoEvents()
                ' Only rows are cleared; the schema built by CatSucursales is kept and reused.
                dt.Clear()
                Try
                    If Not txtarchivo.Text.Trim = String.Empty Then
                        ' Before any row is read, the column marker holds the text Archivo, so a
                        ' failure while opening or reading the file reports Col: Archivo in the
                        ' error message.
                        _cmp = "Archivo"
                        Dim ds As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                        ' Only the first table of the returned DataSet is used; any other sheets
                        ' it holds are ignored.
                        dtExcel = ds.Tables(0)
                        pbar.Value = 0
                        ' The bar's maximum counts every sheet row, including blank ones that are
                        ' skipped below.
                        pbar.Maximum = dtExcel.Rows.Count
                        ' _linea counts accepted rows, not sheet rows. For example, if sheet rows
                        ' 1 and 2 are filled, row 3 is blank and row 4 fails, the message reports
                        ' Linea: 3.
                        _linea = 0
                        For Each row In dtExcel.Rows
                            ' A row whose first cell is blank is skipped entirely: it gets no id
                            ' and does not advance _linea or the progress bar.
                            If Not row(0).ToString.Trim = "" Then
                                ' The counter is raised before the fields are copied, so on a
                                ' failure it already names the row being processed.
                                _linea = _linea + 1
                                rowAdd = dt.NewRow
                                rowAdd("id") = _linea

                                ' _cmp is set to the sheet column index just before each copy. The
                                ' error message then names the exact column that failed, such as a
                                ' missing column when the sheet has fewer than 27, or a value the
                                ' typed column rejects.
                                _cmp = "0"
                                rowAdd("registro") = row(0)
                                _cmp = "1"
                                rowAdd("cve_empresa") = row(1)
                                _cmp = "2"
                                rowAdd("cve_sucursal") = row(2)
                                _cmp = "3"
                                rowAdd("nombre") = row(3)
                                _cmp = "4"
                                rowAdd("calle") = row(4)
                                _cmp = "5"
                                rowAdd("numero") = row(5)
                                _cmp = "6"
                                rowAdd("colonia") = row(6)
                                _cmp = "7"
                                rowAdd("poblacion") = row(7)
                                _cmp = "8"
                                rowAdd("municipio") = row(8)
                                _cmp = "9"
                                rowAdd("estado") = row(9)
                                _cmp = "10"
                                rowAdd("cp") = row(10)
                                _cmp = "11"
                                rowAdd("telefono1") = row(11)
                                _cmp = "12"
                                rowAdd("telefono2") = row(12)
                                _cmp = "13"
                                rowAdd("telefono3") = row(13)
                                _cmp = "14"
                                rowAdd("nom_comercial") = row(14)
                                _cmp = "15"
                                rowAdd("gerente") = row(15)
                                _cmp = "16"
                                rowAdd("representante1") = row(16)
                                _cmp = "17"
                                rowAdd("ocupacion1") = row(17)
                                _cmp = "18"
                                rowAdd("representante2") = row(18)
                                _cmp = "19"
                                rowAdd("ocupacion2") = row(19)
                                _cmp = "20"
                                rowAdd("cta_contable") = row(20)
                                _cmp = "21"
                                rowAdd("subcveempresa") = row(21)
                                _cmp = "22"
                                rowAdd("formulario") = row(22)
                                _cmp = "23"
                                ' This is the first copy into an Integer column. A text cell that
                                ' cannot convert fails here and is reported as Col: 23; the same
                                ' applies to columns 24 and 25.
                                rowAdd("recibonet") = row(23)
                                _cmp = "24"
                                rowAdd("auditanet") = row(24)
                                _cmp = "25"
                                rowAdd("guardata") = row(25)
                                _cmp = "26"
                                rowAdd("comman") = row(26)

                                ' The row joins dt only after every field was copied, so a failing
                                ' sheet row is never added. Rows accepted before the failure stay
                                ' in dt.
                                dt.Rows.Add(rowAdd)
                                pbar.PerformStep()
                            End If
                        Next

                        ' Runs only when the whole sheet was read without error; any exception
                        ' jumps to the handler and skips this call.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' Any failure while reading or copying ends up here. The message combines the
                    ' file name with the last accepted row count and the column marker, and the
                    ' load stops at that point.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (" _
                        & "Linea: " & _linea & ",  " _
                        & "Col: " & _cmp & ")", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, _
                      MessageBoxIcon.Error)

                End Try

            Catch ex As Exception
                ' Only reached for errors outside the inner block, such as showing the loading
                ' label, repainting or clearing dt.
                MessageBox.Show("Cargar_Sucursales: " & ex.Message)
            End Try
        End If

    End Sub
#End Region


End Class
End Namespace
