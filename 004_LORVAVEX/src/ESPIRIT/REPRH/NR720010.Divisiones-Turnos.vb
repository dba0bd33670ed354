' Part of form NR720010 that runs five catalog exports (Divisiones, Deptos, Factores, Puestos,
' Turnos) through CLS_CATALOGOS for the trimmed CveEmpresaOri and CveEmpresaDes keys, then shows
' the rows returned and their count. Four regions pair a Cat routine with an Exportar routine. The
' Cat routine resets the shared DataTable dt to an empty table with that catalog's columns and
' rebuilds TableStyle1 so that each grid column style maps by name to one of those columns. The
' Exportar routine disables and detaches DataGrid1, replaces dt with the table the export returns,
' passes that table to llenacolgrid and writes its row count to Label3. Turnos has only the
' Exportar step. dt, TableStyle1, DataGrid1 and Label3 are form state shared by all five catalogs,
' so each run overwrites what the previous one left there.
Imports System.Data.SqlClient
Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

#Region "Catalogo de Divisiones"
    ''' <summary>
    ''' Only prepares layout: it resets dt to an empty five-column schema and rebuilds TableStyle1
    ''' to match, without touching DataGrid1's data source or calling CLS_CATALOGOS.
    ''' </summary>
    Private Sub CatDivisiones()
        ' Rows are cleared before columns, so the schema is removed from a table that holds no
        ' data. After both calls dt has no rows and no columns, ready for the definitions below.
        dt.Clear()
        dt.Columns.Clear()

        ' id is the only Integer column; every other column in this layout is String.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_division", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("cta_contable", GetType(String))

        ' Drops the styles of whichever catalog was laid out last. Without this, the new styles
        ' would be appended after the old ones, which map to column names this table does not
        ' have.
        TableStyle1.GridColumnStyles.Clear()

        ' A style binds to a dt column only through MappingName, which must equal a column name
        ' added above; HeaderText is just the caption. NullText "" shows DBNull cells as blank,
        ' Width is in pixels, and columns appear in the order their styles are added.
        Dim Column0 As New DataGridTextBoxColumn
        Column0.HeaderText = "Id"
        Column0.NullText = ""
        Column0.Width = 25
        Column0.MappingName = "id"
        Column0.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column0)

        Dim Column1 As New DataGridTextBoxColumn
        Column1.HeaderText = "cve_empresa"
        Column1.NullText = ""
        Column1.Width = 50
        Column1.MappingName = "cve_empresa"
        Column1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column1)

        Dim Column2 As New DataGridTextBoxColumn
        Column2.HeaderText = "cve_division"
        Column2.NullText = ""
        ' The 180-pixel width goes to the catalog's own key column; the Deptos and Factores
        ' layouts give the same position and width to cve_depto and cve_factor.
        Column2.Width = 180
        Column2.MappingName = "cve_division"
        Column2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column2)

        Dim Column3 As New DataGridTextBoxColumn
        Column3.HeaderText = "nombre"
        Column3.NullText = ""
        Column3.Width = 40
        Column3.MappingName = "nombre"
        Column3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column3)

        Dim Column4 As New DataGridTextBoxColumn
        Column4.HeaderText = "cta_contable"
        Column4.NullText = ""
        Column4.Width = 40
        Column4.MappingName = "cta_contable"
        Column4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column4)
    End Sub

    ''' <summary>
    ''' The table returned by ExportaCatDivisiones replaces dt entirely. TableStyle1 therefore lines
    ''' up with it only where its column names match those set by CatDivisiones.
    ''' </summary>
    Private Sub Exportar_Divisiones()
        ' A new CLS_CATALOGOS is created on each run, so no key values carry over from an earlier
        ' export.
        Dim sp As New CLS_CATALOGOS

        Try
            ' The grid is disabled and detached before the export, so it stops showing the
            ' previous table while dt is being swapped.
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            With sp

                ' The keys are trimmed before they reach CLS_CATALOGOS, so "01  " is passed as
                ' "01". If either field is Nothing, Trim throws and the Catch below reports the
                ' error.
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim

                ' The export call does the work. The assignment repoints the shared dt at the
                ' table it returns, and the schema built by CatDivisiones is dropped.
                dt = .ExportaCatDivisiones

                llenacolgrid(dt)
                ' The "#,##0" format groups thousands and shows no decimals. Under a
                ' comma-grouping culture, 12345 rows shows as "Registros : 12,345", and an empty
                ' result shows "Registros : 0".
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            End With

            ' Reached only when the export, llenacolgrid and the label update all complete without
            ' throwing.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Every exception ends here, whether it comes from the copy, the grid fill or the
            ' count. The exception's message is shown, and Label3 keeps the count from the
            ' previous run while the grid stays empty.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Catalogo de Deptos"
    ''' <summary>
    ''' Same pattern as CatDivisiones, with seven columns: the divisions set with cve_depto in the
    ''' key position, plus cve_centro and cve_division at the end.
    ''' </summary>
    Private Sub CatDeptos()
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_depto", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("cta_contable", GetType(String))
        dt.Columns.Add("cve_centro", GetType(String))
        dt.Columns.Add("cve_division", GetType(String))

        ' Styles left over from the previous layout are dropped here, as in CatDivisiones, before
        ' the seven new ones are added.
        TableStyle1.GridColumnStyles.Clear()

        Dim Column0 As New DataGridTextBoxColumn
        Column0.HeaderText = "Id"
        Column0.NullText = ""
        Column0.Width = 25
        Column0.MappingName = "id"
        Column0.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column0)

        Dim Column1 As New DataGridTextBoxColumn
        Column1.HeaderText = "cve_empresa"
        Column1.NullText = ""
        Column1.Width = 50
        Column1.MappingName = "cve_empresa"
        Column1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column1)

        Dim Column2 As New DataGridTextBoxColumn
        Column2.HeaderText = "cve_depto"
        Column2.NullText = ""
        ' cve_depto takes the wide 180-pixel slot in the same position as cve_division in the
        ' divisions layout. In this layout cve_division is the last column, at 40 pixels.
        Column2.Width = 180
        Column2.MappingName = "cve_depto"
        Column2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column2)

        Dim Column3 As New DataGridTextBoxColumn
        Column3.HeaderText = "nombre"
        Column3.NullText = ""
        Column3.Width = 40
        Column3.MappingName = "nombre"
        Column3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column3)

        Dim Column4 As New DataGridTextBoxColumn
        Column4.HeaderText = "cta_contable"
        Column4.NullText = ""
        Column4.Width = 40
        Column4.MappingName = "cta_contable"
        Column4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column4)

        Dim Column5 As New DataGridTextBoxColumn
        Column5.HeaderText = "cve_centro"
        Column5.NullText = ""
        Column5.Width = 40
        Column5.MappingName = "cve_centro"
        Column5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column5)

        Dim Column6 As New DataGridTextBoxColumn
        Column6.HeaderText = "cve_division"
        Column6.NullText = ""
        Column6.Width = 40
        Column6.MappingName = "cve_division"
        Column6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column6)

    End Sub

    ''' <summary>
    ''' Same sequence as Exportar_Divisiones, with ExportaCatDeptos as the source. Each of the five
    ''' Exportar routines repeats these steps inline, so a change to the shared flow must be made in
    ''' all of them.
    ''' </summary>
    Private Sub Exportar_Deptos()
        Dim sp As New CLS_CATALOGOS

        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            With sp

                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim

                ' The count and grid below reflect the table returned by ExportaCatDeptos, not the
                ' empty schema built by CatDeptos.
                dt = .ExportaCatDeptos

                llenacolgrid(dt)
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            End With

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' The routine returns normally on both paths, so a caller cannot tell from the call
            ' alone whether the export succeeded.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Catalogo de Factores"
    ''' <summary>
    ''' Fourteen columns: id as Integer and thirteen String columns, including anio, factor and
    ''' importe.
    ''' </summary>
    Private Sub CatFactores()
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_factor", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("categoria", GetType(String))
        ' Because anio, factor and importe are String columns, a sort on them orders text, so "10"
        ' comes before "9".
        dt.Columns.Add("anio", GetType(String))
        dt.Columns.Add("aguinaldo", GetType(String))
        dt.Columns.Add("vacaciones", GetType(String))
        dt.Columns.Add("pvaca", GetType(String))
        dt.Columns.Add("extra1", GetType(String))
        dt.Columns.Add("extra2", GetType(String))
        dt.Columns.Add("factor", GetType(String))
        dt.Columns.Add("variable", GetType(String))
        dt.Columns.Add("importe", GetType(String))

        ' The previous styles are cleared so that only the fourteen factor columns below are
        ' mapped.
        TableStyle1.GridColumnStyles.Clear()

        Dim Column0 As New DataGridTextBoxColumn
        Column0.HeaderText = "Id"
        Column0.NullText = ""
        Column0.Width = 25
        Column0.MappingName = "id"
        Column0.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column0)

        Dim Column1 As New DataGridTextBoxColumn
        Column1.HeaderText = "cve_empresa"
        Column1.NullText = ""
        Column1.Width = 50
        Column1.MappingName = "cve_empresa"
        Column1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column1)

        Dim Column2 As New DataGridTextBoxColumn
        Column2.HeaderText = "cve_factor"
        Column2.NullText = ""
        ' cve_factor gets the wide slot; every style after it is 40 pixels.
        Column2.Width = 180
        Column2.MappingName = "cve_factor"
        Column2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column2)

        Dim Column3 As New DataGridTextBoxColumn
        Column3.HeaderText = "nombre"
        Column3.NullText = ""
        Column3.Width = 40
        Column3.MappingName = "nombre"
        Column3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column3)

        Dim Column4 As New DataGridTextBoxColumn
        Column4.HeaderText = "categoria"
        Column4.NullText = ""
        Column4.Width = 40
        Column4.MappingName = "categoria"
        Column4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column4)

        Dim Column5 As New DataGridTextBoxColumn
        Column5.HeaderText = "anio"
        Column5.NullText = ""
        Column5.Width = 40
        Column5.MappingName = "anio"
        Column5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column5)

        Dim Column6 As New DataGridTextBoxColumn
        Column6.HeaderText = "aguinaldo"
        Column6.NullText = ""
        Column6.Width = 40
        Column6.MappingName = "aguinaldo"
        Column6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column6)

        Dim Column7 As New DataGridTextBoxColumn
        Column7.HeaderText = "vacaciones"
        Column7.NullText = ""
        Column7.Width = 40
        Column7.MappingName = "vacaciones"
        Column7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column7)

        Dim Column8 As New DataGridTextBoxColumn
        Column8.HeaderText = "pvaca"
        Column8.NullText = ""
        Column8.Width = 40
        Column8.MappingName = "pvaca"
        Column8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column8)

        Dim Column9 As New DataGridTextBoxColumn
        Column9.HeaderText = "extra1"
        Column9.NullText = ""
        Column9.Width = 40
        Column9.MappingName = "extra1"
        Column9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column9)

        Dim Colum10 As New DataGridTextBoxColumn
        Colum10.HeaderText = "extra2"
        Colum10.NullText = ""
        Colum10.Width = 40
        Colum10.MappingName = "extra2"
        Colum10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Colum10)

        Dim Colum11 As New DataGridTextBoxColumn
        Colum11.HeaderText = "factor"
        Colum11.NullText = ""
        Colum11.Width = 40
        Colum11.MappingName = "factor"
        Colum11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Colum11)

        Dim Colum12 As New DataGridTextBoxColumn
        Colum12.HeaderText = "variable"
        Colum12.NullText = ""
        Colum12.Width = 40
        Colum12.MappingName = "variable"
        Colum12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Colum12)

        Dim Colum13 As New DataGridTextBoxColumn
        Colum13.HeaderText = "importe"
        Colum13.NullText = ""
        Colum13.Width = 40
        Colum13.MappingName = "importe"
        Colum13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Colum13)
    End Sub

    ''' <summary>
    ''' Same flow as the other Exportar routines, with ExportaCatFactores as the source of the new
    ''' dt.
    ''' </summary>
    Private Sub Exportar_Factores()
        Dim sp As New CLS_CATALOGOS

        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            With sp

                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim

                ' Any columns the returned table has beyond the fourteen named in CatFactores get
                ' no style here.
                dt = .ExportaCatFactores

                llenacolgrid(dt)
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            End With

            ' The same completion message is shown for every catalog, so the grid and the Label3
            ' count are the only signs of which export ran.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Catalogo de Puestos"
    ''' <summary>
    ''' Twelve columns. Unlike the earlier layouts, every style after Id is 50 pixels wide and no
    ''' column gets the 180-pixel slot.
    ''' </summary>
    Private Sub CatPuestos()
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        ' Rows carry cve_empresa, cve_depto and cve_puesto together, in that order, ahead of the
        ' descriptive columns.
        dt.Columns.Add("cve_depto", GetType(String))
        dt.Columns.Add("cve_puesto", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("factor", GetType(String))
        ' sueldo, plazas and cuota are String columns, so the grid shows and sorts them as text.
        dt.Columns.Add("sueldo", GetType(String))
        dt.Columns.Add("plazas", GetType(String))
        dt.Columns.Add("cuenta", GetType(String))
        dt.Columns.Add("actividad1", GetType(String))
        dt.Columns.Add("actividad2", GetType(String))
        dt.Columns.Add("cuota", GetType(String))

        ' Clearing here keeps the Puestos styles from stacking on top of those from an earlier
        ' catalog.
        TableStyle1.GridColumnStyles.Clear()

        Dim Column0 As New DataGridTextBoxColumn
        Column0.HeaderText = "Id"
        Column0.NullText = ""
        Column0.Width = 25
        Column0.MappingName = "id"
        Column0.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column0)

        Dim Column1 As New DataGridTextBoxColumn
        Column1.HeaderText = "cve_empresa"
        Column1.NullText = ""
        Column1.Width = 50
        Column1.MappingName = "cve_empresa"
        Column1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column1)

        Dim Column2 As New DataGridTextBoxColumn
        Column2.HeaderText = "cve_depto"
        Column2.NullText = ""
        Column2.Width = 50
        Column2.MappingName = "cve_depto"
        Column2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column2)

        Dim Column3 As New DataGridTextBoxColumn
        Column3.HeaderText = "cve_puesto"
        Column3.NullText = ""
        Column3.Width = 50
        Column3.MappingName = "cve_puesto"
        Column3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column3)

        Dim Column4 As New DataGridTextBoxColumn
        Column4.HeaderText = "nombre"
        Column4.NullText = ""
        Column4.Width = 50
        Column4.MappingName = "nombre"
        Column4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column4)

        Dim Column5 As New DataGridTextBoxColumn
        Column5.HeaderText = "factor"
        Column5.NullText = ""
        Column5.Width = 50
        Column5.MappingName = "factor"
        Column5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column5)

        Dim Column6 As New DataGridTextBoxColumn
        Column6.HeaderText = "sueldo"
        Column6.NullText = ""
        Column6.Width = 50
        Column6.MappingName = "sueldo"
        Column6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column6)

        Dim Column7 As New DataGridTextBoxColumn
        Column7.HeaderText = "plazas"
        Column7.NullText = ""
        Column7.Width = 50
        Column7.MappingName = "plazas"
        Column7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column7)

        Dim Column8 As New DataGridTextBoxColumn
        Column8.HeaderText = "cuenta"
        Column8.NullText = ""
        Column8.Width = 50
        Column8.MappingName = "cuenta"
        Column8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column8)

        Dim Column9 As New DataGridTextBoxColumn
        Column9.HeaderText = "actividad1"
        Column9.NullText = ""
        Column9.Width = 50
        Column9.MappingName = "actividad1"
        Column9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column9)

        Dim Column10 As New DataGridTextBoxColumn
        Column10.HeaderText = "actividad2"
        Column10.NullText = ""
        Column10.Width = 50
        Column10.MappingName = "actividad2"
        Column10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column10)

        Dim Column11 As New DataGridTextBoxColumn
        Column11.HeaderText = "cuota"
        Column11.NullText = ""
        Column11.Width = 50
        Column11.MappingName = "cuota"
        Column11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Column11)
    End Sub

    ''' <summary>
    ''' Same flow as the other Exportar routines, with ExportaCatPuestos as the source.
    ''' </summary>
    Private Sub Exportar_Puestos()
        Dim sp As New CLS_CATALOGOS

        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            With sp

                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim

                ' dt is replaced here. If the export throws first, dt keeps whatever table the
                ' previous run left in it.
                dt = .ExportaCatPuestos

                llenacolgrid(dt)
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            End With

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Catalogo de Turnos"
    ''' <summary>
    ''' Turnos has only this export routine. dt takes whatever columns ExportaCatTurnos returns, and
    ''' this file rebuilds no column styles for it.
    ''' </summary>
    Private Sub Exportar_Turnos()
        Dim sp As New CLS_CATALOGOS

        Try
            ' The grid is disabled and detached first, as in the other exports, so the old rows
            ' are not shown during the run.
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            With sp

                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim

                ' The Turnos result goes into the same shared dt that the other four catalogs use.
                dt = .ExportaCatTurnos

                llenacolgrid(dt)
                ' The count comes from the returned table, so a run that finds no rows shows
                ' "Registros : 0".
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            End With

            ' Reached only if none of the steps above threw.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Same error path as the other exports: the message is shown and nothing is rethrown
            ' to the caller.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
End Namespace
