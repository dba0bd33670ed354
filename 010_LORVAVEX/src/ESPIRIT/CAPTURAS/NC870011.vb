' Edits one job-position group of a company and assigns department positions to it. The caller
' sets the company, its title, the operation and the group key before the form loads. On load,
' operation "E" loads the existing group and fills the assignment grids; any other operation
' leaves the assignment panels disabled, and with "A" a successful save by Aceptar enables them.
' Three grids work as a chain: choosing a department refills the available positions, and the
' detail grid lists what the group already holds. The move and remove buttons call the catalog
' layer, then reload detail and positions, pass keys through the shared m_ values, and recompute
' which buttons are enabled; header loads and saves are written to the user audit log.
Imports System.Data
Imports MinetraPresentation.v5._2._5._2
Imports Evrera.v5._2._5._2
Imports Espirit_INVERT
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource


Namespace ESPIRIT.CAPTURAS
Public Class NC870011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tables behind the form: dtGPOPUESTOS holds the group loaded for editing and dtGPOPUESTOS2
    ''' the duplicate-key check. The other three back the department, available-position and
    ''' group-detail grids; they start empty so HabilitaBotones can count their rows before any
    ''' query runs.
    ''' </summary>
    Dim dtGPOPUESTOS As New DataTable
    Dim dtGPOPUESTOS2 As New DataTable
    Dim dtDEPARTAMENTOS As New DataTable
    Dim dtPUESTOS As New DataTable
    Dim dtDETALLEGRUPO As New DataTable
    ''' <summary>
    ''' The operation code, company key, group key and description come in through the properties
    ''' below; _descripcionBITA is the text CreaBitacora writes, and it is rebuilt before each call.
    ''' </summary>
    Private _operacion, _cveempresa, _cveGpoPuesto, _desGpoPuesto, _descripcionBITA As String
    Private mPUESTOS As CLS_GENERAL
    Dim _lcontinua As Boolean = False

    ''' <summary>
    ''' Company title shown in lblEmpresa at load; it is trimmed there, so it must be set before the
    ''' form loads.
    ''' </summary>
    Public Property TitEmpresa() As String
        Get
            Return _TitEmpresa
        End Get
        Set(ByVal Value As String)
            _TitEmpresa = Value
        End Set
    End Property
    ''' <summary>
    ''' Operation code: "E" makes the load fill the form from the catalog, and "A" makes a
    ''' successful save enable the assignment panels.
    ''' </summary>
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property
    ''' <summary>
    ''' Key of the group to edit; TomaDatos upper-cases it to pick the matching row from the catalog
    ''' query.
    ''' </summary>
    Public Property cveGpoPuesto() As String
        Get
            Return _cveGpoPuesto
        End Get
        Set(ByVal Value As String)
            _cveGpoPuesto = Value
        End Set
    End Property
    Public Property DesGpoPuesto() As String
        Get
            Return _desGpoPuesto
        End Get
        Set(ByVal Value As String)
            _desGpoPuesto = Value
        End Set
    End Property


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region


    ''' <summary>
    ''' Order matters here. The table styles must be in place before any grid is bound.
    ''' HabilitaBotones runs after SetCatalogosGenerales, so buttons that Habilita(True) switched on
    ''' in edit mode are turned back off when their tables are empty.
    ''' </summary>
    Private Sub NC870011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Show()
            SetTableStyleDepartamentos()
            SetTableStylePuestos()
            SetTableStyleDetalle()
            SetCatalogosGenerales()
            HabilitaBotones()
            _lcontinua = True

            txtClaveGpo.Focus()

        Catch ex As Exception
            MessageBox.Show("NC870011_Load : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets Cancel for modal callers; a modeless instance is also disposed here after closing.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Starts with every panel disabled; only the edit operation "E" goes on to load the record,
    ''' which enables them again.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try
            lblEmpresa.Text = _TitEmpresa.Trim
            Habilita(False)
            If Operacion = "E" Then
                TomaDatos()
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the group named by cveGpoPuesto and fills the header boxes. It locks the key so it
    ''' cannot change, logs the access, and then fills the department and position grids.
    ''' </summary>
    Private Sub TomaDatos()
        Try

            Dim dtrowupdate As DataRow
            Habilita(True)
            txtClaveGpo.Enabled = False
            dtGPOPUESTOS = CLS_CATALOGOS.GetGrupoPuestos(CveEmpresa.Trim, cveGpoPuesto.Trim)

            ' If no row matches, indexing the Select result with (0) throws, and the catch only
            ' shows the message, so the header boxes stay empty.
            dtrowupdate = dtGPOPUESTOS.Select("CLAVE_GRUPO = '" & cveGpoPuesto.ToUpper.Trim & "'")(0)
            txtClaveGpo.Text = IIf(Not IsDBNull(dtrowupdate.Item("CLAVE_GRUPO")), Trim(dtrowupdate.Item("CLAVE_GRUPO")), "")
            txtDescripcion.Text = IIf(Not IsDBNull(dtrowupdate.Item("DESCRIPCION")), Trim(dtrowupdate.Item("DESCRIPCION")), "")

            ' TomaDatos is only reached for "E", so the label reads EDITAR here; CreaBitacora
            ' later cuts the text to 2000 characters.
            _descripcionBITA = "CATALOGO PUESTOS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA &= ", Grupo Puesto : " & txtClaveGpo.Text & "-" & txtDescripcion.Text.Trim
            CreaBitacora()

            FiltraDepartamentos()
        Catch ex As Exception
            MessageBox.Show("TomaDatos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the header only after ValidaCapturas passes, then writes the audit entry and confirms.
    ''' For operation "A" the key box is locked afterwards, so the assignment calls, which all read
    ''' txtClaveGpo, keep using the saved key. The department and position grids are then loaded.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mPUESTOS = New CLS_GENERAL
        If ValidaCapturas() = True Then
            Try
                With mPUESTOS
                    .CveEmpresa = _cveempresa.Trim
                    .CvePuesto = txtClaveGpo.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                End With

                mPUESTOS.ActualizaGrupoPuestos("A")


                _descripcionBITA = "CATALOGO GRUPO PUESTOS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Grupo Puesto : " & txtClaveGpo.Text.Trim & "-" & txtDescripcion.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                If Operacion.Trim = "A" Then
                    Habilita(True)
                    txtClaveGpo.Enabled = False
                    FiltraDepartamentos()
                End If
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs when the key box loses focus. Any row returned for the typed key counts as a duplicate,
    ''' so the key is cleared and focus goes back to the box.
    ''' </summary>
    Private Sub ValidaExiste()
        Try
            dtGPOPUESTOS2 = CLS_CATALOGOS.GetGrupoPuestos(CveEmpresa.Trim, txtClaveGpo.Text.Trim)
            If dtGPOPUESTOS2.Rows.Count > 0 Then
                MessageBox.Show("El Grupo de Puesto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtClaveGpo.Text = ""
                txtClaveGpo.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaExiste : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the key first and the description second, and reports and focuses only the first
    ''' blank field. Returns True only when both hold non-blank text; an exception leaves the
    ''' default value False.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = False
        Dim lvalida As Boolean
        lvalida = True
        Try

            If txtClaveGpo.Text.Trim() = String.Empty Then
                lvalida = False
                MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtClaveGpo.Focus()
            ElseIf txtDescripcion.Text.Trim() = String.Empty Then
                lvalida = False
                MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDescripcion.Focus()
            End If
            Return lvalida
        Catch ex As Exception
            MessageBox.Show("ValidaCapturas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes one audit row: the date, the time as HH:mm:ss, the logged-in user, the executable
    ''' path plus the form name, the description cut to its first 2000 characters with Mid, and the
    ''' machine name from the COMPUTERNAME environment variable. Failures are shown but do not stop
    ''' the caller.
    ''' </summary>
    Private Sub CreaBitacora()
        Dim mBitacora As CLS_PARAMETROS

        Try
            mBitacora = New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mBitacora.Bita_Fecha = Now.Date
            mBitacora.Bita_Hora = Format(System.DateTime.Now, "HH:mm:ss")
            mBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            mBitacora.Bita_Ejecuta = (Application.ExecutablePath) & "   forma : " & Me.Name
            mBitacora.Bita_Descripcion = _descripcionBITA
            mBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            mBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the three group boxes, the three grids and the four move and remove buttons on or off
    ''' together. HabilitaBotones should run afterwards to narrow the buttons down by row counts.
    ''' </summary>
    Private Sub Habilita(ByVal valor As Boolean)

        Me.GroupBox1.Enabled = valor
        Me.GroupBox2.Enabled = valor
        Me.GroupBox3.Enabled = valor

        Me.dgDetalle.Enabled = valor
        Me.dgDepartamentos.Enabled = valor
        Me.dgPuestos.Enabled = valor

        Me.btnMueveUno.Enabled = valor
        Me.BtnMueveTodos.Enabled = valor

        Me.BtnQuitaUno.Enabled = valor
        Me.BtnQuitaTodos.Enabled = valor

    End Sub

    Private Sub txtClaveGpo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveGpo.LostFocus
        ValidaExiste()
    End Sub


    ''' <summary>
    ''' Reloads all departments of the company and rebinds through Nothing so the grid drops its old
    ''' binding. It selects the first row when there is one, then refreshes the positions for it.
    ''' </summary>
    Private Sub FiltraDepartamentos()
        Try
            dtDEPARTAMENTOS = CLS_CATALOGOS.GetDepartamentoByGrupoPuestos(CveEmpresa.Trim)
            dgDepartamentos.DataSource = Nothing
            dgDepartamentos.DataSource = dtDEPARTAMENTOS
            If dtDEPARTAMENTOS.Rows.Count > 0 Then
                dgDepartamentos.Select(0)
            End If
            FiltraPuestos()
        Catch ex As Exception
            MessageBox.Show("FiltraDepartamentos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when there are no departments. Otherwise it reloads the detail grid first,
    ''' because the position query needs the current detail row's ID_GRUPO (column 1), or 0 when the
    ''' group has no detail yet, plus the selected department key (column 0). The first returned
    ''' position becomes m_CLAVE_PUESTO, and the buttons are recomputed.
    ''' </summary>
    Private Sub FiltraPuestos()
        Try
            If dtDEPARTAMENTOS.Rows.Count > 0 Then

                MuestraDetalleGrupo()
                ' Reads by grid column position, so this depends on CLAVE_DEPTO being the first
                ' column added in SetTableStyleDepartamentos.
                m_CLAVE_DEPTO = dgDepartamentos.Item(dgDepartamentos.CurrentRowIndex, 0)
                m_ID_GRUPO = 0
                If dtDETALLEGRUPO.Rows.Count > 0 Then
                    m_ID_GRUPO = dgDetalle.Item(dgDetalle.CurrentRowIndex, 1)
                End If


                dtPUESTOS = CLS_CATALOGOS.GetPuestosByGrupoPuestos(CveEmpresa.Trim, m_CLAVE_DEPTO.Trim, m_ID_GRUPO)
                dgPuestos.DataSource = Nothing
                dgPuestos.DataSource = dtPUESTOS
                If dtPUESTOS.Rows.Count > 0 Then
                    dgPuestos.Select(0)
                    m_CLAVE_PUESTO = dgPuestos.Item(dgPuestos.CurrentRowIndex, 0)
                End If

                HabilitaBotones()

            End If

        Catch ex As Exception
            MessageBox.Show("FiltraPuestos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the department column styles to the grid's existing first table style, which must
    ''' already be defined. The key column has width 0, so the user cannot see it but the code can
    ''' still read it as column 0.
    ''' </summary>
    Private Sub SetTableStyleDepartamentos()

        Dim mColTextBox As New DataGridTextBoxColumn
        Try
            dgDepartamentos.AllowNavigation = True
            Dim gTS As DataGridTableStyle = dgDepartamentos.TableStyles(0)
            'Clave
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "CLAVE_DEPTO"
            mColTextBox.HeaderText = ""
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 0
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            ''Desripcion
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "DESCRIPCION"
            mColTextBox.HeaderText = "Descripcion"
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 234
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            gTS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleDepartamentos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the departments: CLAVE_PUESTO is hidden at index 0, where IntegraPuesto and
    ''' FiltraPuestos read it, followed by the visible description.
    ''' </summary>
    Private Sub SetTableStylePuestos()

        Dim mColTextBox As New DataGridTextBoxColumn
        Try
            dgPuestos.AllowNavigation = True
            Dim gTS As DataGridTableStyle = dgPuestos.TableStyles(0)
            'Clave
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "CLAVE_PUESTO"
            mColTextBox.HeaderText = ""
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 0
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            ''Desripcion
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "DESCRIPCION"
            mColTextBox.HeaderText = "Descripcion"
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 234
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            gTS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStylePuestos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Column order is relied on elsewhere. Index 0 is ID, read by BtnQuitaUno_Click, and index 1
    ''' is ID_GRUPO, read by FiltraPuestos and BtnQuitaTodos_Click; both are hidden with width 0.
    ''' </summary>
    Private Sub SetTableStyleDetalle()

        Dim mColTextBox As New DataGridTextBoxColumn
        Try
            dgDetalle.AllowNavigation = True
            Dim gTS As DataGridTableStyle = dgDetalle.TableStyles(0)
            'Clave
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "ID"
            mColTextBox.HeaderText = ""
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 0
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "ID_GRUPO"
            mColTextBox.HeaderText = ""
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 0
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            ''DEPARTAMENTO
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "DES_DEPTO"
            mColTextBox.HeaderText = "Departamento"
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 186
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)

            'PUESTO
            mColTextBox = New DataGridTextBoxColumn
            mColTextBox.MappingName = "DES_PUESTO"
            mColTextBox.HeaderText = "Puesto"
            mColTextBox.Alignment = HorizontalAlignment.Left
            mColTextBox.Width = 186
            mColTextBox.NullText = ""
            gTS.GridColumnStyles.Add(mColTextBox)


            gTS.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyleDetalle : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the selected position to the group, then refreshes the available positions and the
    ''' button states.
    ''' </summary>
    Private Sub btnMueveUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMueveUno.Click
        IntegraPuesto()
        FiltraPuestos()
        HabilitaBotones()
    End Sub

    ''' <summary>
    ''' Keeps the current cell in column 0 and highlights the whole row, then refreshes the
    ''' positions for the newly chosen department.
    ''' </summary>
    Private Sub dgDepartamentos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDepartamentos.CurrentCellChanged
        Dim _CurrentCell As DataGridCell
        With _CurrentCell
            .RowNumber = dgDepartamentos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDepartamentos.CurrentCell = _CurrentCell
        dgDepartamentos.Select(_CurrentCell.RowNumber)
        FiltraPuestos()


    End Sub

    Private Sub BtnMueveTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMueveTodos.Click
        IntegraTodosPuesto()
        FiltraPuestos()
        HabilitaBotones()
    End Sub

    ''' <summary>
    ''' Passes the company, the group key from the text box, and the keys in column 0 of the current
    ''' department and position rows, then reloads the detail grid.
    ''' </summary>
    Private Sub IntegraPuesto()
        m_CLAVE_DEPTO = dgDepartamentos.Item(dgDepartamentos.CurrentRowIndex, 0)
        m_CLAVE_PUESTO = dgPuestos.Item(dgPuestos.CurrentRowIndex, 0)

        CLS_CATALOGOS.IntegraPuestoByGrupo(CveEmpresa.Trim, txtClaveGpo.Text.Trim, m_CLAVE_DEPTO.Trim, m_CLAVE_PUESTO.Trim)
        MuestraDetalleGrupo()

    End Sub

    ''' <summary>
    ''' Same call as IntegraPuesto, but with "T" in the position argument, applied to the current
    ''' department.
    ''' </summary>
    Private Sub IntegraTodosPuesto()
        m_CLAVE_DEPTO = dgDepartamentos.Item(dgDepartamentos.CurrentRowIndex, 0)
        m_CLAVE_PUESTO = "T"

        CLS_CATALOGOS.IntegraPuestoByGrupo(CveEmpresa.Trim, txtClaveGpo.Text.Trim, m_CLAVE_DEPTO.Trim, m_CLAVE_PUESTO.Trim)
        MuestraDetalleGrupo()
    End Sub

    ''' <summary>
    ''' Reloads what the group already contains, keyed by the company and the text-box group key,
    ''' and rebinds through Nothing.
    ''' </summary>
    Private Sub MuestraDetalleGrupo()
        dtDETALLEGRUPO = CLS_CATALOGOS.GetDetalleByGrupoPuestos(CveEmpresa.Trim, txtClaveGpo.Text.Trim)
        dgDetalle.DataSource = Nothing
        dgDetalle.DataSource = dtDETALLEGRUPO

    End Sub

    ''' <summary>
    ''' Pins the current cell to column 0 and selects the full row; unlike the department grid, it
    ''' triggers no reload.
    ''' </summary>
    Private Sub dgPuestos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPuestos.CurrentCellChanged
        Dim _CurrentCell As DataGridCell
        With _CurrentCell
            .RowNumber = dgPuestos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgPuestos.CurrentCell = _CurrentCell
        dgPuestos.Select(_CurrentCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Removes one detail entry by its ID (column 0) with mode "I", then reloads the detail, the
    ''' positions and the buttons. The button is only enabled while the detail has rows, so a
    ''' current row exists.
    ''' </summary>
    Private Sub BtnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnQuitaUno.Click
        m_ID_GRUPO = dgDetalle.Item(dgDetalle.CurrentRowIndex, 0)

        CLS_CATALOGOS.QuitaPuestoByGrupo(m_ID_GRUPO, "I", "")

        MuestraDetalleGrupo()
        FiltraPuestos()

        HabilitaBotones()
    End Sub

    ''' <summary>
    ''' Removes with mode "G", using the group ID from column 1 and m_CLAVE_DEPTO, which holds the
    ''' department last read by FiltraPuestos or an Integra call.
    ''' </summary>
    Private Sub BtnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnQuitaTodos.Click
        m_ID_GRUPO = dgDetalle.Item(dgDetalle.CurrentRowIndex, 1)

        CLS_CATALOGOS.QuitaPuestoByGrupo(m_ID_GRUPO, "G", m_CLAVE_DEPTO)

        MuestraDetalleGrupo()
        FiltraPuestos()

        HabilitaBotones()
    End Sub

    ''' <summary>
    ''' Selects the row the same way as the other grids, with no reload.
    ''' </summary>
    Private Sub dgDetalle_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.CurrentCellChanged
        Dim _CurrentCell As DataGridCell
        With _CurrentCell
            .RowNumber = dgDetalle.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDetalle.CurrentCell = _CurrentCell
        dgDetalle.Select(_CurrentCell.RowNumber)

    End Sub


    ''' <summary>
    ''' The move buttons need available positions and the remove buttons need detail rows. Counts
    ''' are formatted with digit grouping, so 1234 rows show as "Registros : 1,234" under an en-US
    ''' style culture.
    ''' </summary>
    Private Sub HabilitaBotones()
        Me.btnMueveUno.Enabled = IIf(dtPUESTOS.Rows.Count > 0, True, False)
        Me.BtnMueveTodos.Enabled = IIf(dtPUESTOS.Rows.Count > 0, True, False)

        Me.BtnQuitaUno.Enabled = IIf(dtDETALLEGRUPO.Rows.Count > 0, True, False)
        Me.BtnQuitaTodos.Enabled = IIf(dtDETALLEGRUPO.Rows.Count > 0, True, False)

        Me.Label4.Text = "Registros : " & Format(dtDEPARTAMENTOS.Rows.Count, "#,##0")
        Me.Label5.Text = "Registros : " & Format(dtPUESTOS.Rows.Count, "#,##0")
        Me.Label7.Text = "Registros : " & Format(dtDETALLEGRUPO.Rows.Count, "#,##0")
    End Sub

End Class
End Namespace
