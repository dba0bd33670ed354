' Builds a 26-column table layout for the shared table dt and a matching grid style, then fills dt
' from the first table returned for the spreadsheet whose path is in txtarchivo. Cells are copied
' by position, not by header. RegistroFiniquitos must run before Cargar_Finiquitos, because rows
' are written by column name and a missing column raises an exception on assignment. While
' loading, the fields _linea and _cmp track the current row and column so that the error message
' can point at the failing cell. After a complete load, the filled dt is passed to verleidos.
Imports LORVAVEX.Visuales
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.BusinessProcess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.ESPIRIT.REPRH.NR
Imports excel = Microsoft.Office.Interop.Excel

Imports System.ComponentModel.Container
Imports System.Runtime.InteropServices

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets dt to an empty table with a fixed schema and rebuilds TableStyle1 to match it. It can
    ''' be called again safely, because both the rows and the columns are cleared before the columns
    ''' are added back.
    ''' </summary>
    Private Sub RegistroFiniquitos()

        ' Rows are cleared before the columns. Without Columns.Clear, a second call would add a
        ' column name that already exists, and DataColumnCollection.Add raises
        ' DuplicateNameException for that.
        dt.Clear()
        dt.Columns.Clear()

        ' "id" is the only Integer column, and it is filled from the load counter rather than from
        ' the spreadsheet. The other columns are strings or dates, so a cell value is converted
        ' when it is assigned to a row.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("modo", GetType(String))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave_sucursal", GetType(String))
        dt.Columns.Add("clave_centro", GetType(String))
        dt.Columns.Add("clave_depto", GetType(String))
        dt.Columns.Add("clave_puesto", GetType(String))
        dt.Columns.Add("tipo_trabajador", GetType(String))
        dt.Columns.Add("factor_integracion", GetType(String))
        dt.Columns.Add("sueldo_diario", GetType(String))
        dt.Columns.Add("sueldo_variable", GetType(String))
        dt.Columns.Add("sueldo_integrado", GetType(String))
        ' The four Date columns are the only typed spreadsheet fields. A cell whose value cannot
        ' be converted to Date throws when assigned in Cargar_Finiquitos, which aborts the load at
        ' that cell.
        dt.Columns.Add("fecha_ingreso", GetType(Date))
        dt.Columns.Add("fecha_baja", GetType(Date))
        dt.Columns.Add("fecha_aplicacion", GetType(Date))
        dt.Columns.Add("fecha_pago", GetType(Date))
        dt.Columns.Add("clave_finiquito", GetType(String))
        dt.Columns.Add("clave_causa", GetType(String))
        dt.Columns.Add("cheque", GetType(String))
        dt.Columns.Add("clave_concepto", GetType(String))
        dt.Columns.Add("cap1", GetType(String))
        dt.Columns.Add("cap2", GetType(String))
        dt.Columns.Add("cap3", GetType(String))
        ' Amounts such as total and exento are kept as text, so this table does no numeric check
        ' or formatting on them.
        dt.Columns.Add("total", GetType(String))
        dt.Columns.Add("exento", GetType(String))


        'cargar estilo

        TableStyle1.GridColumnStyles.Clear()

        ' Each grid style is bound to a dt column through MappingName, which must match the column
        ' name exactly or the grid will not show that column. NullText "" shows empty cells
        ' instead of the grid's default null marker.
        Dim boolcol As New DataGridTextBoxColumn
        boolcol.HeaderText = "id"
        boolcol.NullText = ""
        ' "id" is given a narrower width (20) than the 50 used by every other column.
        boolcol.Width = 20
        boolcol.MappingName = "id"
        boolcol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol)

        Dim boolcol1 As New DataGridTextBoxColumn
        boolcol1.HeaderText = "clave_trabajador"
        boolcol1.NullText = ""
        boolcol1.Width = 50
        boolcol1.MappingName = "clave_trabajador"
        boolcol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol1)

        Dim boolcol2 As New DataGridTextBoxColumn
        boolcol2.HeaderText = "modo"
        boolcol2.NullText = ""
        boolcol2.Width = 50
        boolcol2.MappingName = "modo"
        boolcol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol2)

        Dim boolcol3 As New DataGridTextBoxColumn
        boolcol3.HeaderText = "clave_empresa"
        boolcol3.NullText = ""
        boolcol3.Width = 50
        boolcol3.MappingName = "clave_empresa"
        boolcol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol3)

        Dim boolcol4 As New DataGridTextBoxColumn
        boolcol4.HeaderText = "clave_sucursal"
        boolcol4.NullText = ""
        boolcol4.Width = 50
        boolcol4.MappingName = "clave_sucursal"
        boolcol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol4)

        Dim boolcol5 As New DataGridTextBoxColumn
        boolcol5.HeaderText = "clave_centro"
        boolcol5.NullText = ""
        boolcol5.Width = 50
        boolcol5.MappingName = "clave_centro"
        boolcol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol5)

        Dim boolcol6 As New DataGridTextBoxColumn
        boolcol6.HeaderText = "clave_depto"
        boolcol6.NullText = ""
        boolcol6.Width = 50
        boolcol6.MappingName = "clave_depto"
        boolcol6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol6)

        Dim boolcol7 As New DataGridTextBoxColumn
        boolcol7.HeaderText = "clave_puesto"
        boolcol7.NullText = ""
        boolcol7.Width = 50
        boolcol7.MappingName = "clave_puesto"
        boolcol7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol7)

        Dim boolcol8 As New DataGridTextBoxColumn
        boolcol8.HeaderText = "tipo_trabajador"
        boolcol8.NullText = ""
        boolcol8.Width = 50
        boolcol8.MappingName = "tipo_trabajador"
        boolcol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol8)

        Dim boolcol9 As New DataGridTextBoxColumn
        boolcol9.HeaderText = "factor_integracion"
        boolcol9.NullText = ""
        boolcol9.Width = 50
        boolcol9.MappingName = "factor_integracion"
        boolcol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol9)

        Dim boolcol10 As New DataGridTextBoxColumn
        boolcol10.HeaderText = "sueldo_diario"
        boolcol10.NullText = ""
        boolcol10.Width = 50
        boolcol10.MappingName = "sueldo_diario"
        boolcol10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol10)

        Dim boolcol11 As New DataGridTextBoxColumn
        boolcol11.HeaderText = "sueldo_variable"
        boolcol11.NullText = ""
        boolcol11.Width = 50
        boolcol11.MappingName = "sueldo_variable"
        boolcol11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol11)

        Dim boolcol12 As New DataGridTextBoxColumn
        boolcol12.HeaderText = "sueldo_integrado"
        boolcol12.NullText = ""
        boolcol12.Width = 50
        boolcol12.MappingName = "sueldo_integrado"
        boolcol12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol12)

        Dim boolcol13 As New DataGridTextBoxColumn
        boolcol13.HeaderText = "fecha_ingreso"
        boolcol13.NullText = ""
        boolcol13.Width = 50
        boolcol13.MappingName = "fecha_ingreso"
        boolcol13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol13)

        Dim boolcol14 As New DataGridTextBoxColumn
        boolcol14.HeaderText = "fecha_baja"
        boolcol14.NullText = ""
        boolcol14.Width = 50
        boolcol14.MappingName = "fecha_baja"
        boolcol14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol14)

        Dim boolcol15 As New DataGridTextBoxColumn
        boolcol15.HeaderText = "fecha_aplicacion"
        boolcol15.NullText = ""
        boolcol15.Width = 50
        boolcol15.MappingName = "fecha_aplicacion"
        boolcol15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol15)

        Dim boolcol16 As New DataGridTextBoxColumn
        boolcol16.HeaderText = "fecha_pago"
        boolcol16.NullText = ""
        boolcol16.Width = 50
        boolcol16.MappingName = "fecha_pago"
        boolcol16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol16)

        Dim boolcol17 As New DataGridTextBoxColumn
        boolcol17.HeaderText = "clave_finiquito"
        boolcol17.NullText = ""
        boolcol17.Width = 50
        boolcol17.MappingName = "clave_finiquito"
        boolcol17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol17)

        Dim boolcol18 As New DataGridTextBoxColumn
        boolcol18.HeaderText = "clave_causa"
        boolcol18.NullText = ""
        boolcol18.Width = 50
        boolcol18.MappingName = "clave_causa"
        boolcol18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol18)

        Dim boolcol19 As New DataGridTextBoxColumn
        boolcol19.HeaderText = "cheque"
        boolcol19.NullText = ""
        boolcol19.Width = 50
        boolcol19.MappingName = "cheque"
        boolcol19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol19)

        Dim boolcol20 As New DataGridTextBoxColumn
        boolcol20.HeaderText = "clave_concepto"
        boolcol20.NullText = ""
        boolcol20.Width = 50
        boolcol20.MappingName = "clave_concepto"
        boolcol20.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol20)

        Dim boolcol21 As New DataGridTextBoxColumn
        boolcol21.HeaderText = "cap1"
        boolcol21.NullText = ""
        boolcol21.Width = 50
        boolcol21.MappingName = "cap1"
        boolcol21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol21)

        Dim boolcol22 As New DataGridTextBoxColumn
        boolcol22.HeaderText = "cap2"
        boolcol22.NullText = ""
        boolcol22.Width = 50
        boolcol22.MappingName = "cap2"
        boolcol22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol22)

        Dim boolcol23 As New DataGridTextBoxColumn
        boolcol23.HeaderText = "cap3"
        boolcol23.NullText = ""
        boolcol23.Width = 50
        boolcol23.MappingName = "cap3"
        boolcol23.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol23)

        Dim boolcol24 As New DataGridTextBoxColumn
        boolcol24.HeaderText = "total"
        boolcol24.NullText = ""
        boolcol24.Width = 50
        boolcol24.MappingName = "total"
        boolcol24.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol24)


        ' This is the last of 26 styles, one for each dt column, kept in the same order as the
        ' schema above.
        Dim boolcol25 As New DataGridTextBoxColumn
        boolcol25.HeaderText = "exento"
        boolcol25.NullText = ""
        boolcol25.Width = 50
        boolcol25.MappingName = "exento"
        boolcol25.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(boolcol25)

    End Sub

    ''' <summary>
    ''' Reads the selected spreadsheet into dt, one dt row per spreadsheet row with a non-blank
    ''' first cell. The table schema from RegistroFiniquitos must already exist. If the path text
    ''' box is empty, the method does nothing.
    ''' </summary>
    Private Sub Cargar_Finiquitos()
        If txtarchivo.Text.Trim = String.Empty Then Exit Sub

        Try

            ' Application.DoEvents lets the form repaint, so the "loading" label appears before
            ' the blocking file read starts.
            lblcargando.Visible = True
            Application.DoEvents()

            ' Only the rows are removed here. The columns and grid style built by
            ' RegistroFiniquitos stay in place.
            dt.Clear()

            'leer archivo de excel

            Try

                If txtarchivo.Text.Trim = String.Empty Then Exit Sub
                ' Setting _cmp to "Archivo" makes an error while opening or reading the file
                ' report "Col: Archivo" instead of a stale column number from an earlier load.
                _cmp = "Archivo"
                Dim ds As DataSet
                ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                ' Only the first table of the returned DataSet is used. Any other tables are
                ' ignored.
                dtExcel = ds.Tables(0)
                pbar.Value = 0
                ' The progress maximum counts every spreadsheet row, including skipped ones. The
                ' bar only advances for rows that are actually loaded, so it stops short of full
                ' when rows are skipped.
                pbar.Maximum = dtExcel.Rows.Count
                _linea = 0
                Dim rowS As DataRow
                For Each rowS In dtExcel.Rows

                    ' A row is skipped when its first cell (clave_trabajador) is empty or only
                    ' whitespace. A DBNull cell gives "" from ToString, so it is skipped too.
                    If Not rowS(0).ToString.Trim = "" Then

                        ' _linea counts loaded rows only, so "id" is a 1-based sequence and not
                        ' the spreadsheet row number. Example: with sheet rows A, blank, B, row B
                        ' gets id 2. The counter is increased before copying, so an error message
                        ' reports the number of the row that failed.
                        _linea += 1

                        Dim row As DataRow = dt.NewRow

                        row("id") = _linea

                        'cargar informacion en dt

                        _cmp = "0"
                        ' Columns map strictly by position: spreadsheet column 0 goes to
                        ' clave_trabajador, and so on up to column 24 for exento. A sheet with
                        ' fewer than 25 columns throws on the first missing index, and _cmp then
                        ' names that index. Updating _cmp before each assignment lets the catch
                        ' report the exact cell. Example: a bad fecha_ingreso on the third loaded
                        ' row reports "Linea: 3, Col: 12".
                        row("clave_trabajador") = rowS(0)

                        _cmp = "1"
                        row("modo") = rowS(1)

                        _cmp = "2"
                        row("clave_empresa") = rowS(2)

                        _cmp = "3"
                        row("clave_sucursal") = rowS(3)

                        _cmp = "4"
                        row("clave_centro") = rowS(4)

                        _cmp = "5"
                        row("clave_depto") = rowS(5)

                        _cmp = "6"
                        row("clave_puesto") = rowS(6)

                        _cmp = "7"
                        row("tipo_trabajador") = rowS(7)

                        _cmp = "8"
                        row("factor_integracion") = rowS(8)

                        _cmp = "9"
                        row("sueldo_diario") = rowS(9)

                        _cmp = "10"
                        row("sueldo_variable") = rowS(10)

                        _cmp = "11"
                        row("sueldo_integrado") = rowS(11)

                        _cmp = "12"
                        ' This is the first Date assignment. Columns 12 to 15 are where non-date
                        ' text in the spreadsheet usually surfaces as a conversion error.
                        row("fecha_ingreso") = rowS(12)

                        _cmp = "13"
                        row("fecha_baja") = rowS(13)

                        _cmp = "14"
                        row("fecha_aplicacion") = rowS(14)

                        _cmp = "15"
                        row("fecha_pago") = rowS(15)

                        _cmp = "16"
                        row("clave_finiquito") = rowS(16)

                        _cmp = "17"
                        row("clave_causa") = rowS(17)

                        _cmp = "18"
                        row("cheque") = rowS(18)

                        _cmp = "19"
                        row("clave_concepto") = rowS(19)

                        _cmp = "20"
                        row("cap1") = rowS(20)

                        _cmp = "21"
                        row("cap2") = rowS(21)

                        _cmp = "22"
                        row("cap3") = rowS(22)

                        _cmp = "23"
                        row("total") = rowS(23)

                        _cmp = "24"
                        row("exento") = rowS(24)

                        ' A row is added only after all 25 cells have copied without error. If a
                        ' cell fails, the rows loaded so far stay in dt, but no later rows are
                        ' read.
                        dt.Rows.Add(row)
                        pbar.PerformStep()

                    End If

                Next

                ' verleidos runs only when the whole file has loaded. A failure jumps to the catch
                ' and skips this call.
                verleidos(dt)

            Catch ex As Exception
                ' This message reports the file path, the loaded-row counter and the column
                ' marker, but not the exception text. Example: "Linea: 0, Col: Archivo" means the
                ' failure happened before any row was read.
                MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try


        Catch ex As Exception
            ' Catches failures outside the inner block, such as errors while updating the label or
            ' calling DoEvents, and shows the exception message prefixed with the method name.
            MessageBox.Show("Cargar_Finiquitos: " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
