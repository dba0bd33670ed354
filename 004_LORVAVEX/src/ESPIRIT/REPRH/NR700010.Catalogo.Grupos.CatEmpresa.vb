' Drives a Windows form that loads catalog and history spreadsheets into a grid, validates each
' row, and then imports the rows. Choosing an entry in cmbCatalogo rebuilds the columns of dt and
' the grid styles, picks the spreadsheet path under the startup folder, and enables loading only
' when that file exists. For the group catalog, Cargar_CatGrupos fills dt from the first sheet.
' Revisar_CatGrupos then validates every row through CLS_CATALOGOS and enables export only when no
' row failed, and Exportar_CatGrupos writes the rows one by one. The shared fields _linea and _cmp
' carry the current row and column into error messages.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessEntity
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.IO
Imports System.Data.OleDb
Imports System.Object

Imports System.Security.Principal.WindowsIdentity
Imports LORVAVEX.ESPIRIT.BASE
Imports LORVAVEX.ESPIRIT.NORBERIA
Imports LORVAVEX.PROCNASA.BusinessEntity.SistemasBase
Imports System.DBNull

Namespace ESPIRIT.REPRH
Partial Public Class NR700010

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Spreadsheet path chosen by the catalog selection; it keeps its previous value when the
    ''' selected index matches no case.
    ''' </summary>
    Dim path As String
    ''' <summary>
    ''' Key column name set for each catalog alongside path; most catalogs use "clave", while others
    ''' use names such as "cveempresa", "empresa" or "clave_trabajador".
    ''' </summary>
    Dim campollave As String

    ''' <summary>
    ''' While loading, this counts the spreadsheet rows that are kept. During review or import it
    ''' holds the id of the row being processed, so every error message can report it.
    ''' </summary>
    Dim _linea As Integer
    ''' <summary>
    ''' Holds the result of the latest ValidaIntegridadCatalogos call made during review.
    ''' </summary>
    Dim _error As Boolean
    ' para revisar
    Dim dtExcel As DataTable
    ''' <summary>
    ''' Names what was being read when a load failed: "Archivo" while the file opens, then "0" or
    ''' "1" for the spreadsheet column being copied.
    ''' </summary>
    Dim _cmp As String

    ''' <summary>
    ''' Resets the form before switching catalogs. Export and review stay disabled until a new load
    ''' and review, and every option checkbox is hidden and unchecked so a choice made for one
    ''' catalog does not carry over to the next.
    ''' </summary>
    Private Sub cmbCatalogo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCatalogo.SelectedIndexChanged

        btnexportar.Enabled = False
        btnRevisar.Enabled = False

        ' Hiding Label3 and Label4 removes the progress and count text left from the previous
        ' catalog.
        Label3.Visible = False
        Label4.Visible = False
        chkAplicaRef.Visible = False
        chkAplicaRef.Checked = False
        chkForzar.Visible = False
        chkForzar.Checked = False

        chkAfectar.Visible = False
        chkAfectar.Checked = False
        chkResAnt.Visible = False
        chkResAnt.Checked = False


        ' Each index maps to one catalog: its setup routine rebuilds the grid columns, then path
        ' and campollave are set. Only index 12 shows chkAfectar and chkResAnt, and only index 19
        ' shows chkAplicaRef and chkForzar. An index outside 0 to 26, such as -1 with no
        ' selection, runs no case and leaves path unchanged.
        Select Case cmbCatalogo.SelectedIndex
            Case 0
                CatGrupos()
                path = Application.StartupPath & "\exportar\Cat_Grupos.xls"
                campollave = "clave"
            Case 1
                CatEmpresa()
                path = Application.StartupPath & "\exportar\Cat_Empresas.xls"
                campollave = "clave"
            Case 2
                CatFrecuenciasPago()
                path = Application.StartupPath & "\exportar\Cat_Periodos.xls"
                campollave = "cveempresa"
            Case 3
                CatRegPatronal()
                path = Application.StartupPath & "\exportar\Cat_Regpat.xls"
                campollave = "clave"
            Case 4
                CatSucursales()
                path = Application.StartupPath & "\exportar\Cat_Sucursales.xls"
                campollave = "clave"
            Case 5
                CatCenCostos()
                path = Application.StartupPath & "\exportar\Cat_Cencos.xls"
                campollave = "clave"
            Case 6
                CatDivisiones()
                path = Application.StartupPath & "\exportar\Cat_Divisiones.xls"
                campollave = "clave"
            Case 7
                CatDeptos()
                path = Application.StartupPath & "\exportar\Cat_Deptos.xls"
                campollave = "clave"
            Case 8
                CatFactores()
                path = Application.StartupPath & "\exportar\Cat_Factores.xls"
                campollave = "clave"
            Case 9
                CatPuestos()
                path = Application.StartupPath & "\exportar\Cat_Puestos.xls"
                campollave = "clave"
            Case 10
                CatTurnos()
                path = Application.StartupPath & "\exportar\Cat_Turnos.xls"
                campollave = "empresa"
            Case 11
                CatTrabajadores()
                path = Application.StartupPath & "\exportar\Tra_Trabajadores.xls"
                campollave = "clave"
            Case 12
                chkAfectar.Visible = True
                chkResAnt.Visible = True
                Movimientos_Afiliatorios()
                path = Application.StartupPath & "\exportar\Tra_Afiliatorios.xls"
                campollave = "clave"
            Case 13
                HistorialesSDP()
                path = Application.StartupPath & "\exportar\Tra_HistorialesSDP.xls"
                campollave = "clave"
            Case 14
                RegistroAusentismos()
                path = Application.StartupPath & "\exportar\Hist_Ausentismos.xls"
                campollave = "cveempresa"
            Case 15
                RegistroIncapacidades()
                path = Application.StartupPath & "\exportar\Hist_Incapacidades.xls"
                campollave = "clave_trabajador"
            Case 16
                RegistroVacaciones()
                path = Application.StartupPath & "\exportar\Hist_Vacaciones.xls"
                campollave = "clave_trabajador"
            Case 17
                RegistroHistInfonavit()
                path = Application.StartupPath & "\exportar\Hist_Infonavit.xls"
                campollave = "clave_trabajador"
            Case 18
                RegistroSaldos()
                path = Application.StartupPath & "\exportar\Hist_Saldos.xls"
                campollave = "clave_trabajador"
            Case 19
                chkAplicaRef.Visible = True
                chkForzar.Visible = True
                RegistroAcumulados()
                path = Application.StartupPath & "\exportar\Hist_Acumulados.xls"
                campollave = "clave_trabajador"
            Case 20
                RegistroFiniquitos()
                path = Application.StartupPath & "\exportar\Hist_Finiquitos.xls"
                campollave = "clave_trabajador"
            Case 21
                RegistroCursos()
                path = Application.StartupPath & "\exportar\Cat_Cursos_Capa.xls"
                campollave = "clave"
            Case 22
                RegistroInstructores()
                path = Application.StartupPath & "\exportar\Cat_Instructores_Capa.xls"
                campollave = "clave"
            Case 23
                RegistroRelacionInstCurso()
                path = Application.StartupPath & "\exportar\Cat_Relacion_Instructor_Curso.xls"
                campollave = "clave_instructor"
            Case 24
                RegistroProgramacionCurso()
                path = Application.StartupPath & "\exportar\Cat_Programacion_Cursos.xls"
                campollave = "clave_curso"
            Case 25
                RegistroRelacionProgTrabajadores()
                path = Application.StartupPath & "\exportar\Cat_Programacion_Curso_Trabajador.xls"
                campollave = "clave_curso"
            Case 26
                CatTrabajadores_Integral()
                path = Application.StartupPath & "\exportar\Tra_Trabajadores_Integral.xls"
                campollave = "clave"


        End Select

        ' The path is copied to txtarchivo, which the load routine reads. The operation is reset
        ' to index 0, which is the case where the import makes its opening call with linea 0.
        txtarchivo.Text = path
        cmbOperacion.SelectedIndex = 0
        ' Dir returns an empty string when the file is missing, and VB compares Nothing as equal
        ' to an empty string. So a missing file makes this test False, shows the message and
        ' disables btnAceptar.
        If Dir(path) <> Nothing Then
            btnAceptar.Enabled = True
        Else
            MessageBox.Show("El archivo " & path & " no existe")
            btnAceptar.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Shows the load result: it resets the progress bar, swaps the loading label for the count
    ''' label and binds the grid only when there are rows. A null or empty table leaves the grid
    ''' disabled with a count of 0. For example, 1234 rows display as "Registros leidos : 1,234".
    ''' </summary>
    Private Sub verleidos(ByVal DataT As DataTable)
        Me.pbar.Value = 0
        Label4.Visible = True
        lblcargando.Visible = False

        If Not DataT Is Nothing Then

            If DataT.Rows.Count > 0 Then
                Me.DataGrid1.Enabled = True
                Me.DataGrid1.DataSource = DataT
                Label4.Text = "Registros leidos : " & Format(DataT.Rows.Count, "#,##0")
            Else
                Me.DataGrid1.Enabled = False
                Me.DataGrid1.DataSource = Nothing
                Label4.Text = "Registros leidos : 0"
            End If

        Else
            Me.DataGrid1.Enabled = False
            Me.DataGrid1.DataSource = Nothing
            Label4.Text = "Registros leidos : 0"

        End If
    End Sub


    ''' <summary>
    ''' Ends a review. On error, export stays disabled and the NR700011 summary opens; otherwise
    ''' export is enabled, and in this file that is the only place btnexportar becomes enabled.
    ''' </summary>
    Private Sub ValidaErrores(ByVal HayError As Boolean)
        If HayError Then
            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Se Presentaron Errores", "", MessageBoxButtons.OK, MessageBoxIcon.Error)

            'Presentar pantalla de resumen
            Dim oReporte As New NR700011
            ' ShowDialog blocks until the summary closes, and Dispose then releases the form,
            ' since a form shown modally is not disposed when it closes.
            oReporte.ShowDialog()
            oReporte.Dispose()
        Else
            Label3.Visible = False
            btnexportar.Enabled = True
            MessageBox.Show("Revision Terminada Correctamente", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ' catgrupos
    Private Sub CatGrupos()
        ' Rebuilds dt with three columns for the group catalog. The grid styles below find these
        ' columns by MappingName, so renaming a column here needs the same change in its style.
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("descripcion", GetType(String))

        ' Clearing the old styles keeps columns from the previously selected catalog out of the
        ' grid.
        TableStyle1.GridColumnStyles.Clear()

        Dim Column01 As New DataGridTextBoxColumn
        With Column01
            .HeaderText = "Id"
            .NullText = ""
            .Width = 25
            .MappingName = "id"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column01)

        Dim Column02 As New DataGridTextBoxColumn
        With Column02
            .HeaderText = "Clave"
            .NullText = ""
            .Width = 50
            .MappingName = "clave"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column02)

        Dim Column03 As New DataGridTextBoxColumn
        With Column03
            .HeaderText = "Descripcion"
            .NullText = ""
            .Width = 700
            .MappingName = "descripcion"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column03)
    End Sub
    ''' <summary>
    ''' Reads the spreadsheet named in txtarchivo into dt, taking column 0 as clave and column 1 as
    ''' descripcion, then shows the count through verleidos.
    ''' </summary>
    Private Sub Cargar_CatGrupos()
        Dim row As DataRow, rowdt As DataRow
        Try
            ' An empty path returns silently, before the loading label is shown.
            If txtarchivo.Text.Trim = String.Empty Then Return
            lblcargando.Visible = True
            ' DoEvents lets the form paint the loading label before the spreadsheet read blocks
            ' the interface.
            Application.DoEvents()
            dt.Clear()
            Dim ds As DataSet
            With Me
                Try
                    If Me.txtarchivo.Text.Trim <> String.Empty Then
                        _cmp = "Archivo"
                        ' Only the first table returned is read. _cmp is "Archivo" at this point,
                        ' so a failure while opening is reported as a file error.
                        ds = CLS_Excel.GetExcelData(Me.txtarchivo.Text.Trim)
                        Me.dtExcel = ds.Tables(0)

                        Me.pbar.Value = 0
                        ' The maximum is the total row count, but the bar steps only for kept
                        ' rows, so blank rows leave it below the maximum; verleidos then resets it
                        ' to 0.
                        Me.pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0
                        For Each row In dtExcel.Rows
                            ' si el grupo viene vacio nomas no lo toma en cuenta...
                            If row(0).ToString.Trim <> "" Then
                                ' Ids count only kept rows. For example, sheet rows "A", blank,
                                ' "B" get ids 1 and 2, so an id can differ from the spreadsheet
                                ' row number.
                                _linea += 1
                                rowdt = dt.NewRow
                                rowdt("id") = _linea
                                ' _cmp is updated before each copy so that an exception is
                                ' reported with the right column. For example, a sheet with fewer
                                ' than two columns fails on row(1) and reports Col: 1.
                                _cmp = "0"
                                rowdt("clave") = row(0)
                                _cmp = "1"
                                rowdt("descripcion") = row(1)
                                dt.Rows.Add(rowdt)
                                Me.pbar.PerformStep()
                            End If
                        Next
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' Because _linea is incremented before the copies, the message shows the id
                    ' the failing row would have received.
                    MessageBox.Show("Error al Abrir Archivo " & Me.txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End With

        Catch ex As Exception
            MessageBox.Show("Cargar_CatGrupos: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Writes dt through ImportaCatGrupos, and a True result from any call stops the run with an
    ''' abort message. When operation index 0 is selected, one call with linea 0 and Operacion "I"
    ''' runs before any row is sent.
    ''' </summary>
    Private Sub Exportar_CatGrupos()
        Dim row As DataRow
        Dim clsDatosCat As New CLS_CATALOGOS

        Try

            If cmbOperacion.SelectedIndex = 0 Then
                clsDatosCat.linea = 0 ' para que borre la tabla
                clsDatosCat.CveEmpresa = ""
                clsDatosCat.Descripcion = ""
                clsDatosCat.Operacion = "I"
                ' If this opening call returns True, no row from dt is sent.
                If clsDatosCat.ImportaCatGrupos Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            ' Each row is sent with Operacion "C" and linea set to its id plus 1. For example, id
            ' 1 goes out as linea 2, while the opening call uses 0.
            For Each row In dt.Rows
                ' recoge registro a registro en grid y graba en base de datos
                With clsDatosCat
                    ' recuperando el contador de registros leidos que se asigno al grid
                    _linea = CType(row.Item("id"), Integer)
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    ' DoEvents repaints the counter label between database calls so progress stays
                    ' visible.
                    Application.DoEvents()
                    .linea = _linea + 1
                    ' DBNull cells are sent as empty strings rather than passing DBNull on.
                    .CveEmpresa = IIf(Not IsDBNull(row.Item("clave")), row.Item("clave"), "")
                    .Descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
                    .Operacion = "C"
                    If .ImportaCatGrupos Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With

            Next
            Label3.Visible = False
            ' After a complete import, export is disabled, so the same rows need a new review
            ' before another import.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' On an exception, Label3 keeps the id of the row that was being processed.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Makes one validation call with every field blank or zero and Operacion "I" before a review
    ''' loop. Its result is ignored, and an exception is only shown, so the caller carries on either
    ''' way.
    ''' </summary>
    Private Sub InicializaRevisionCatalogos()
        ' solo para llenar las variables que necesita el sp de revision
        ' en las de catalogos de nominas no se comparten nada 
        ' pero la de trabajadores se llena con los datos del contrato, asi que hay que pasarle todos los datos posibles para hacer la validación
        Dim clsDatosCat As New CLS_CATALOGOS
        'seteando el objeto
        Try
            Label3.Visible = True
            clsDatosCat.Operacion = "I"
            clsDatosCat.CveLogin = ""
            clsDatosCat.CveTrab = ""
            clsDatosCat.CveEmpresa = ""
            clsDatosCat.CveSucursal = ""
            clsDatosCat.CveDepartamento = ""
            clsDatosCat.CveCentroCosto = ""
            clsDatosCat.CvePuesto = ""
            clsDatosCat.CveFactor = ""
            clsDatosCat.TipoFactor = ""
            clsDatosCat.tipo_nomina = ""
            clsDatosCat.turno = ""
            clsDatosCat.alta_reingreso = Now.Date
            clsDatosCat.ImporteTotal = 0
            clsDatosCat.Clase = ""
            clsDatosCat.descanso1 = ""
            clsDatosCat.descanso2 = ""

            clsDatosCat.Aguinaldo = "0"
            clsDatosCat.Vacaciones = "0"
            clsDatosCat.Pvaca = "0"
            clsDatosCat.Extra1 = "0"
            clsDatosCat.Extra2 = "0"
            clsDatosCat.Factor = "0"
            clsDatosCat.variable = "0"
            clsDatosCat.importe = "0"

            clsDatosCat.ValidaIntegridadCatalogos() ' dejando el cierre para agilizar la revision 
        Catch ex As Exception
            MessageBox.Show("InicializaRevisionCatalogos " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Validates every row of dt with Operacion "CG", passing the group key in CveLogin and linea
    ''' equal to the row id. All rows are checked even after a failure, and the flag
    ''' bPresentarError, once set, decides the outcome in ValidaErrores.
    ''' </summary>
    Private Sub Revisar_CatGrupos()
        Dim row As DataRow
        Dim bPresentarError As Boolean = False
        'objeto de negocios
        Dim clsDatosCat As New CLS_CATALOGOS

        Try
            Label3.Visible = True
            ' Runs once, before the loop, so the "I" call comes before every "CG" call.
            InicializaRevisionCatalogos()
            For Each row In dt.Rows
                ' recoge registro a registro en grid y revisa en base de datos
                With clsDatosCat
                    ' recuperando el contador de registros leidos que se asigno al grid
                    _linea = CType(row.Item("id"), Integer)
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "CG"
                    .linea = _linea
                    .CveLogin = IIf(Not IsDBNull(row.Item("clave")), row.Item("clave"), "")

                    ' limpiar variables que no se validan
                    .CveTrab = ""
                    .CveEmpresa = ""
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Index 0 of cmbOperacion gives "I" and any other index gives "C". Index 0 is
                    ' also the case where the import clears with its opening call.
                    .Clase = (IIf(cmbOperacion.SelectedIndex = 0, "I", "C"))
                    .descanso1 = ""
                    .descanso2 = ""

                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' A True result marks this row as failed, but the loop continues to the next
                    ' row.
                    _error = .ValidaIntegridadCatalogos()

                    If _error Then
                        bPresentarError = True
                    End If

                End With

            Next

            ' Reached only when the loop finishes. An exception skips this call, which leaves
            ' export disabled.
            ValidaErrores(bPresentarError)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' catemp
    Private Sub CatEmpresa()
        ' Rebuilds dt with 19 columns for the company catalog. Counting id as position 1,
        ' municipio is position 8 and grupo is position 19.
        dt.Clear()
        dt.Columns.Clear()
        '1 id
        dt.Columns.Add("id", GetType(Integer))
        ' 2 Clave
        dt.Columns.Add("clave", GetType(String))
        ' 3 nombre
        dt.Columns.Add("nombre", GetType(String))
        ' 4 rfc
        dt.Columns.Add("rfc", GetType(String))
        ' 5 Calle
        dt.Columns.Add("calle", GetType(String))
        '6 colonia
        dt.Columns.Add("colonia", GetType(String))
        ' 7 poblacion
        dt.Columns.Add("poblacion", GetType(String))
        'municipio
        dt.Columns.Add("municipio", GetType(String))
        ' 8 estado
        dt.Columns.Add("estado", GetType(String))
        ' 9 cp
        dt.Columns.Add("cp", GetType(String))
        ' 10 telefono1
        dt.Columns.Add("telefono1", GetType(String))
        ' 11 telefono2
        dt.Columns.Add("telefono2", GetType(String))
        ' 12 telefono3
        dt.Columns.Add("telefono3", GetType(String))
        ' 13 representante
        dt.Columns.Add("representante", GetType(String))
        ' 14 ocupacion
        dt.Columns.Add("ocupacion", GetType(String))
        ' 15 banco
        ' clave
        dt.Columns.Add("banco", GetType(String))
        ' 16 Clave Perfil
        ' clave
        dt.Columns.Add("cveperfil", GetType(String))
        ' 17 Descripcion Perfil
        ' descripcion
        dt.Columns.Add("desperfil", GetType(String))
        ' 18 Grupo
        ' grupos
        dt.Columns.Add("grupo", GetType(String))


        ' Nineteen styles follow, one per column, each found by MappingName. Only id, clave and
        ' nombre get widths other than 40 (25, 50 and 180).
        TableStyle1.GridColumnStyles.Clear()
        ' id
        Dim Column01 As New DataGridTextBoxColumn
        With Column01
            .HeaderText = "Id"
            .NullText = ""
            .Width = 25
            .MappingName = "id"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column01)

        Dim Column02 As New DataGridTextBoxColumn
        With Column02
            .HeaderText = "Clave"
            .NullText = ""
            .Width = 50
            .MappingName = "clave"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column02)

        Dim Column03 As New DataGridTextBoxColumn
        With Column03
            .HeaderText = "Nombre"
            .NullText = ""
            .Width = 180
            .MappingName = "nombre"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column03)

        Dim Column04 As New DataGridTextBoxColumn
        With Column04
            .HeaderText = "Rfc"
            .NullText = ""
            .Width = 40
            .MappingName = "rfc"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column04)

        Dim Column05 As New DataGridTextBoxColumn
        With Column05
            .HeaderText = "Calle"
            .NullText = ""
            .Width = 40
            .MappingName = "calle"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column05)

        Dim Column06 As New DataGridTextBoxColumn
        With Column06
            .HeaderText = "Colonia"
            .NullText = ""
            .Width = 40
            .MappingName = "colonia"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column06)

        Dim Column07 As New DataGridTextBoxColumn
        With Column07
            .HeaderText = "Poblacion"
            .NullText = ""
            .Width = 40
            .MappingName = "poblacion"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column07)

        Dim Column08 As New DataGridTextBoxColumn
        With Column08
            .HeaderText = "Municipio"
            .NullText = ""
            .Width = 40
            .MappingName = "municipio"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column08)

        Dim Column09 As New DataGridTextBoxColumn
        With Column09
            .HeaderText = "Estado"
            .NullText = ""
            .Width = 40
            .MappingName = "estado"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column09)

        Dim Column10 As New DataGridTextBoxColumn
        With Column10
            .HeaderText = "Cp"
            .NullText = ""
            .Width = 40
            .MappingName = "cp"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column10)

        Dim Column11 As New DataGridTextBoxColumn
        With Column11
            .HeaderText = "Telefono1"
            .NullText = ""
            .Width = 40
            .MappingName = "telefono1"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column11)

        Dim Column12 As New DataGridTextBoxColumn
        With Column12
            .HeaderText = "Telefono2"
            .NullText = ""
            .Width = 40
            .MappingName = "telefono2"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column12)

        Dim Column13 As New DataGridTextBoxColumn
        With Column13
            .HeaderText = "Telefono3"
            .NullText = ""
            .Width = 40
            .MappingName = "telefono3"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column13)

        Dim Column14 As New DataGridTextBoxColumn
        With Column14
            .HeaderText = "Representante"
            .NullText = ""
            .Width = 40
            .MappingName = "representante"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column14)

        Dim Column15 As New DataGridTextBoxColumn
        With Column15
            .HeaderText = "Ocupacion"
            .NullText = ""
            .Width = 40
            .MappingName = "ocupacion"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column15)

        Dim Column16 As New DataGridTextBoxColumn
        With Column16
            .HeaderText = "Clave Banco"
            .NullText = ""
            .Width = 40
            .MappingName = "banco"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column16)

        Dim Column17 As New DataGridTextBoxColumn
        With Column17
            .HeaderText = "Clave Perfil"
            .NullText = ""
            .Width = 40
            .MappingName = "cveperfil"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column17)

        Dim Column18 As New DataGridTextBoxColumn
        With Column18
            .HeaderText = "Descripcion Perfil"
            .NullText = ""
            .Width = 40
            .MappingName = "desperfil"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column18)

        Dim Column19 As New DataGridTextBoxColumn
        With Column19
            .HeaderText = "Grupo"
            .NullText = ""
            .Width = 40
            .MappingName = "grupo"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Column19)

    End Sub


End Class
End Namespace
