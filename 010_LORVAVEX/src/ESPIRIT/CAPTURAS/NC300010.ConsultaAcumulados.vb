' Windows form that looks up one worker by key and shows that worker's accumulated amounts for a
' chosen year in three read-only grids: annual, bimonthly and monthly. Load sets up the grid
' column styles, fills the company catalog, creates the worker and general objects and defaults
' the year. When the key box loses focus, the key is checked against dtTRABAJADORES, the worker's
' basic record is loaded into mTRABAJADOR, and ConsultaAcumulados then fetches the three tables,
' fills catalog descriptions and enables buttons. The lContinua flag is shared by the help
' handlers and the focus handler, so the lookup does not run while a help dialog has focus.
Imports System.Data.SqlClient
Imports System.Math

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.dll_LORVAVEX_Captura
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

    'Catálogos de Datos Generales

    Private Sub NC300010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The version text is shown in the status bar message panel.
        Dim lsVersion As String = "20.1.9.1232"
        Dim lsCopyRight As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim

        sbpMensaje.Text = lsVersion.Trim

        ValidaEsInvert()

        ' Column styles are added before any data is bound. Each setup reads TableStyles(0), so
        ' every grid must already have one table style; if not, the error is caught and shown.
        SetTableStyleAnual_()
        SetTableStyleBimestral_()
        SetTableStyleMensual_()

        ' Label38 is shown only when the monthly query flags a difference. Print and export stay
        ' disabled until a consultation has run.
        Label38.Visible = False
        btnImprimir.Enabled = False
        btnExportar.Enabled = False


        'Catálogos Generales
        SetCatalogosGenerales()
        GetCatalogoConceptos_()

        ' mTRABAJADOR must exist before the first time txtClave loses focus, because the lookup
        ' loads the worker through it.
        mTRABAJADOR = New CLS_TRABAJADOR
        mGENERAL = New CLS_GENERAL

        ' The year defaults to the current year. The queries read it with Val and then
        ' Integer.Parse, so "2024" gives 2024, "20x4" gives 20 and "abc" gives 0.
        txtAnio.Text = Now.Year.ToString

        picEstatusInactivo.Visible = False

        'Default behaviors

        SetValidDataEntryEvents()

        lContinua2 = True
        txtClave.Focus()
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control as Tab would. Leaving txtClave this way fires its
    ''' LostFocus lookup.
    ''' </summary>
    Private Sub NC300010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub
    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
    End Sub

    ''' <summary>
    ''' F4 opens the name search. lContinua is false while the dialog is open, so the focus loss it
    ''' causes does not look up a partial key. The chosen key is only looked up when txtClave next
    ''' loses focus.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub
    ''' <summary>
    ''' Double-click opens the same search as F4, with the same lContinua guard.
    ''' </summary>
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub
    ''' <summary>
    ''' Losing focus is the only trigger for the worker lookup and the consultation. It is skipped
    ''' while a help dialog is open or the key is blank.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try

            If lContinua = True Then
                staBar.Panels.Item(1).Text = ""

                If txtClave.Text.Trim <> String.Empty Then
                    ' The key is matched exactly, after Trim, against the worker table already
                    ' loaded in memory. No database call is made to check that it exists.
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'").Length > 0 Then
                        'Trabajador existe
                        With mTRABAJADOR
                            .Clave = txtClave.Text.Trim
                            ' LoadKardexBasico fills the name, organisation keys, dates, status
                            ' and photo that are read in the lines below.
                            .LoadKardexBasico()

                            lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                            lblClaveCompania.Text = .ClaveCompania.Trim
                            lblClaveSucursal.Text = .ClaveSucursal.Trim
                            lblClaveDepto.Text = .ClaveDepartamento.Trim
                            lblClavePuesto.Text = .ClavePuesto.Trim
                            ' A FechaAlta equal to the default date (midnight, 1/1/0001) counts as
                            ' unset. In that case the alta label shows FechaIngreso and the
                            ' ingreso label is blank. Otherwise alta shows FechaAlta and ingreso
                            ' shows FechaIngreso.
                            lblFechaAlta.Text = IIf(.FechaAlta = #12:00:00 AM#, .FechaIngreso.ToShortDateString, .FechaAlta)
                            lblFechaIngreso.Text = IIf(.FechaAlta = #12:00:00 AM#, "", .FechaIngreso.ToShortDateString)

                            ' The inactive marker is shown only for workers whose Activo is false.
                            picEstatusInactivo.Visible = Not .Activo

                            picFoto.Image = .GetFotografia
                        End With

                        ' The accumulated amounts are fetched only after the worker has been found
                        ' and loaded, since the queries run on mTRABAJADOR.
                        ConsultaAcumulados()

                    Else
                        ' For an unknown key the user is warned and focus returns to the key box.
                        ' The grids keep whatever they showed before.
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error during the lookup is shown with the method name as a prefix and is not
            ' rethrown.
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The steps run in a fixed order: annual, bimonthly, monthly, then descriptions, buttons and
    ''' permissions. Each query method catches its own errors, so one failed query does not stop the
    ''' others, and print and export are still enabled. The operation is cmbOperacion's
    ''' SelectedIndex, which is -1 when nothing is selected.
    ''' </summary>
    Private Sub ConsultaAcumulados()
        If txtClave.Text.Trim() <> String.Empty Then
            GetAcumuladosAnuales_(txtClave.Text, cmbOperacion.SelectedIndex)
            GetAcumuladosBimestrales_(txtClave.Text, cmbOperacion.SelectedIndex)
            GetAcumuladosMensual_(txtClave.Text, cmbOperacion.SelectedIndex)

            SetDescripcionesFromCatalgoos()

            btnImprimir.Enabled = True
            btnExportar.Enabled = True

            SetPermisivos()
        End If
    End Sub
    ''' <summary>
    ''' One handler serves all three grids. The sender identifies which grid's current cell changed.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAnual.CurrentCellChanged, dgBimestral.CurrentCellChanged, dgMensual.CurrentCellChanged
        Dim dg As DataGrid
        Dim dgCell As DataGridCell

        dg = CType(sender, DataGrid)
        With dgCell
            .RowNumber = dg.CurrentRowIndex
            .ColumnNumber = 0
        End With
    End Sub
#Region "Get Catalogos generales"

    ''' <summary>
    ''' Only the companies allowed for the logged-in user's login are loaded. With at least one, the
    ''' first is selected and FiltroPorEmpresa runs. With none, HabilitaDesa(False) is called and
    ''' FiltroPorEmpresa is not run.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            HabilitaDesa(True)
            FiltroPorEmpresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' The worker is the one already set on mTRABAJADOR by the lookup, and the data is restricted
    ''' by the year, FiltroEmpresa and the operation index. The new table replaces dtANUAL and
    ''' becomes the grid's source.
    ''' </summary>
    Private Sub GetAcumuladosAnuales_(ByVal ClaveTrabajador As String, ByVal Operacion As Int32)
        Try

            ' The previous table's rows are emptied before the reference is replaced by the new
            ' result.
            dtANUAL.Clear()

            dtANUAL = mTRABAJADOR.GetAcumuladosAnualesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim(), Operacion)

            ' With AllowNew off, the read-only grid shows no blank row for adding records.
            dtANUAL.DefaultView.AllowNew = False
            dgAnual.DataSource = dtANUAL

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosAnuales_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the annual query, but for the six bimonthly columns, bound to dgBimestral.
    ''' </summary>
    Private Sub GetAcumuladosBimestrales_(ByVal ClaveTrabajador As String, ByVal Operacion As Int32)
        Try


            dtBIMESTRAL.Clear()

            dtBIMESTRAL = mTRABAJADOR.GetAcumuladosBimestralesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim(), Operacion)

            dtBIMESTRAL.DefaultView.AllowNew = False
            dgBimestral.DataSource = dtBIMESTRAL

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosBimestrales_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the annual query, for monthly columns. It also decides whether the
    ''' difference label is shown.
    ''' </summary>
    Private Sub GetAcumuladosMensual_(ByVal ClaveTrabajador As String, ByVal Operacion As Int32)
        Try

            dtMENSUAL.Clear()

            dtMENSUAL = mTRABAJADOR.GetAcumuladosMensualesPorEmpresa(Integer.Parse(Val(txtAnio.Text)), FiltroEmpresa.Trim(), Operacion)

            dtMENSUAL.DefaultView.AllowNew = False
            dgMensual.DataSource = dtMENSUAL

            Dim lsExisteDif As String
            ' The difference flag is read only from the first row. A missing or empty table counts
            ' as "NO".
            If Not dtMENSUAL Is Nothing AndAlso dtMENSUAL.Rows.Count > 0 Then
                lsExisteDif = dtMENSUAL.Rows(0)("existe_dif")
            Else
                lsExisteDif = "NO"
            End If

            ' Label38 shows only for the exact value "SI". For example, a first row with
            ' existe_dif "SI" shows it, and "NO" or an empty table hides it.
            Label38.Visible = IIf(lsExisteDif = "SI", True, False)


        Catch ex As Exception
            MessageBox.Show("GetAcumuladosMensual_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Ayuda de trabajadores"
    ''' <summary>
    ''' The search dialog is prefilled with the current key and shows key, first name and paternal
    ''' surname. A chosen row sets the key and writes the name as first name, paternal, maternal.
    ''' That order differs from the lookup, which puts the surnames first.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Dim drAyuda As DataRow

        Try

            drAyuda = Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Ayuda de trabajadores", _
                                          "CLAVE_TRABAJADOR", "Clave", _
                                          "NOMBRE", "Nombre", _
                                          "PATERNO", "Apellido", _
                                          "", "")

            If Not drAyuda Is Nothing Then
                txtClave.Text = drAyuda("CLAVE_TRABAJADOR")

                Dim lsNombre As String = IIf(Not IsDBNull(drAyuda("nombre")), Trim(drAyuda("nombre")), "")
                Dim lsPaterno As String = IIf(Not IsDBNull(drAyuda("paterno")), Trim(drAyuda("paterno")), "")
                Dim lsMaterno As String = IIf(Not IsDBNull(drAyuda("materno")), Trim(drAyuda("materno")), "")

                lblNombre.Text = lsNombre & " " & lsPaterno & " " & lsMaterno
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The annual grid has key, concept, annual, aguinaldo, PTU, finiquito and savings-fund
    ''' columns. Widths total 80 + 345 + 5 × 90 = 875. Each MappingName must match a column name
    ''' returned by the annual query, or that column is not shown.
    ''' </summary>
    Private Sub SetTableStyleAnual_()
        Dim dgTextColumn As New DataGridTextBoxColumn

        Try
            Dim ts As DataGridTableStyle = dgAnual.TableStyles(0)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "CLAVE_CONCEPTO"
            dgTextColumn.HeaderText = "Clave"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 80
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "descripcion"
            dgTextColumn.HeaderText = "Concepto"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 345
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "anual"
            dgTextColumn.HeaderText = "Anual"
            ' The format puts thousands separators and two decimals, so 1234.5 shows as
            ' "1,234.50". A null amount shows as "0".
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 90
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "aguinaldo"
            dgTextColumn.HeaderText = "Aguinaldo"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 90
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)


            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "ptu"
            dgTextColumn.HeaderText = "PTU"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 90
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "finiquito"
            dgTextColumn.HeaderText = "Finiquito"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 90
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "fondoahorro"
            dgTextColumn.HeaderText = "Fondo Ahorro"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 90
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            ' The whole grid is read-only and has no row headers. The same settings are used in
            ' the bimonthly and monthly grids.
            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            ' All three style methods report errors under the same "SetTableStyle_" label.
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The bimonthly grid has key and concept, then bimestre_1 to bimestre_6. Widths total 80 + 315
    ''' + 6 × 80 = 875, the same as the annual grid.
    ''' </summary>
    Private Sub SetTableStyleBimestral_()
        Dim dgTextColumn As New DataGridTextBoxColumn

        Try
            Dim ts As DataGridTableStyle = dgBimestral.TableStyles(0)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "CLAVE_CONCEPTO"
            dgTextColumn.HeaderText = "Clave"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 80
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "descripcion"
            dgTextColumn.HeaderText = "Concepto"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 315
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_1"
            dgTextColumn.HeaderText = "Bimestre 1"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_2"
            dgTextColumn.HeaderText = "Bimestre 2"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_3"
            dgTextColumn.HeaderText = "Bimestre 3"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_4"
            dgTextColumn.HeaderText = "Bimestre 4"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_5"
            dgTextColumn.HeaderText = "Bimestre 5"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "bimestre_6"
            dgTextColumn.HeaderText = "Bimestre 6"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The monthly grid has key and concept, then January to December. Widths total 80 + 300 + 12 ×
    ''' 80 = 1340, so it is wider than the other two grids.
    ''' </summary>
    Private Sub SetTableStyleMensual_()
        Dim dgTextColumn As New DataGridTextBoxColumn

        Try
            Dim ts As DataGridTableStyle = dgMensual.TableStyles(0)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "CLAVE_CONCEPTO"
            dgTextColumn.HeaderText = "Clave"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 80
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "descripcion"
            dgTextColumn.HeaderText = "Concepto"
            dgTextColumn.Alignment = HorizontalAlignment.Left
            dgTextColumn.Width = 300
            dgTextColumn.NullText = ""
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "enero"
            dgTextColumn.HeaderText = "Enero"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "Febrero"
            dgTextColumn.HeaderText = "Febrero"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "marzo"
            dgTextColumn.HeaderText = "Marzo"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "abril"
            dgTextColumn.HeaderText = "Abril"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)


            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "mayo"
            dgTextColumn.HeaderText = "Mayo"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "junio"
            dgTextColumn.HeaderText = "Junio"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "julio"
            dgTextColumn.HeaderText = "Julio"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "agosto"
            dgTextColumn.HeaderText = "Agosto"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "septiembre"
            dgTextColumn.HeaderText = "Septiembre"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "octubre"
            dgTextColumn.HeaderText = "Octubre"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "noviembre"
            dgTextColumn.HeaderText = "Noviembre"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            dgTextColumn = New DataGridTextBoxColumn()
            dgTextColumn.MappingName = "diciembre"
            dgTextColumn.HeaderText = "Diciembre"
            dgTextColumn.Format = "##,##0.00"
            dgTextColumn.Alignment = HorizontalAlignment.Right
            dgTextColumn.Width = 80
            dgTextColumn.NullText = "0"
            ts.GridColumnStyles.Add(dgTextColumn)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Descriptions are looked up from the key labels filled by the worker lookup, so this must run
    ''' after that lookup. Whenever no catalog row matches, that description label ends up empty.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim drow() As DataRow
        Dim lsClaveCompania As String
        Dim lsDescCompania As String
        Dim lsClaveSucursal As String
        Dim lsDescSucursal As String = ""
        Dim lsClaveDepto As String
        Dim lsDescDepto As String = ""
        Dim lsClavePuesto As String
        Dim lsDescPuesto As String = ""

        Try

            lsClaveCompania = lblClaveCompania.Text
            drow = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & lsClaveCompania.Trim & "'")
            If drow.Length > 0 Then
                lsDescCompania = drow(0)("nombre_compania")
            End If

            lsClaveSucursal = lblClaveSucursal.Text
            drow = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lsClaveSucursal.Trim & "'")
            If drow.Length > 0 Then
                lsDescSucursal = drow(0)("nombre_sucursal")
            End If

            lsClaveDepto = lblClaveDepto.Text
            drow = dtDEPTOS.Select("CLAVE_DEPTO='" & lsClaveDepto.Trim & "'")
            If drow.Length > 0 Then
                lsDescDepto = drow(0)("nombre_depto")
            End If

            lsClavePuesto = lblClavePuesto.Text
            ' A position is matched by its own key together with the department key, so the same
            ' position key can belong to different departments.
            drow = dtPUESTOS.Select("CLAVE_PUESTO='" & lsClavePuesto.Trim & "' and clave_depto = '" & lblClaveDepto.Text.Trim & "'")
            If drow.Length > 0 Then
                lsDescPuesto = drow(0)("nombre_puesto")
            End If

            ' All four description labels are assigned together, after every lookup has finished.
            lblDescCompania.Text = lsDescCompania
            lblDescSucursal.Text = lsDescSucursal
            lblDescDepto.Text = lsDescDepto
            lblDescPuesto.Text = lsDescPuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the main search, this one shows first name, paternal and maternal surnames, and fills
    ''' the name label from nombre_completo as well as the key.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre2_()
        Dim drAyuda As DataRow

        Try

            drAyuda = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", _
                                          "nombre", "Nombre", _
                                          "paterno", "Paterno", _
                                          "materno", "Materno", _
                                          "", "")

            If Not drAyuda Is Nothing Then
                txtClave.Text = Trim(drAyuda("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(drAyuda("nombre_completo"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This search is used by F4 and double-click. It searches by full name with the key beside it,
    ''' and only sets txtClave. The name and the amounts load when the box next loses focus.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Dim drAyuda As DataRow

        Try

            drAyuda = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", _
                                          "nombre_completo", "Nombre", _
                                          "CLAVE_TRABAJADOR", "Clave", _
                                          "", "", _
                                          "", "")

            If Not drAyuda Is Nothing Then
                txtClave.Text = Trim(drAyuda("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The six button panels are enabled only when the user has the Consultar permission. Nothing
    ''' here disables them, so without that permission they keep their existing state.
    ''' </summary>
    Private Sub SetPermisivos()
        Try
            If gUSUARIO.Permiso(eAccionSistema.Consultar) Then
                pnlBotones1.Enabled = True
                pnlBotones2.Enabled = True
                pnlbotonesB1.Enabled = True
                pnlbotonesB2.Enabled = True
                pnlbotonesM1.Enabled = True
                pnlbotonesM2.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show("SetPermisivos : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
