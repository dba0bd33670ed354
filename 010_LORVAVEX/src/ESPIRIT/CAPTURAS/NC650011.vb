' Drives a Windows Forms screen for mass worker movements: a baja (leave) date and branch, plus an
' optional reingreso (re-entry) branch and date. On load it binds company, branch,
' employer-registration, reason and classification catalogs, filtered by the logged-in user and
' the chosen company, and picking a branch selects its registration. The search button loads
' matching workers into a grid whose rows carry a checkable aplica flag. The apply button sends
' each flagged worker, then makes one closing call with the reason and classification, and writes
' an audit entry. The lcontinua flag keeps selection handlers quiet while combos are being
' rebound.
Imports System.Data
Imports System.Windows.Forms
Imports Ralvalix.Win32
Imports LORVAVEX.DATOS
Imports LORVAVEX.COMUNES
Namespace ESPIRIT.CAPTURAS
Public Class NC650011
    Inherits System.Windows.Forms.Form

    Private _usuario As String

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Each branch and registration catalog is loaded twice into separate tables, so the two combos
    ''' have separate currency managers and their selections move independently; binding both combos
    ''' to one table would make them share a position.
    ''' </summary>
    Private dtSUCURSALES1 As DataTable
    Private dtSUCURSALES2 As DataTable
    Private dtPERSONAL As DataTable
    Private dtEMPRESA As DataTable
    Private dtREGPATRONALES1 As DataTable
    Private dtREGPATRONALES2 As DataTable
    Private dtMOTIVOS As DataTable
    Private dtCLASIFICACION As DataTable

    Private _FiltroEmpresa As String

    ''' <summary>
    ''' Stays False while combos are being filled, so their SelectedIndexChanged handlers skip the
    ''' cascading reloads until the data is consistent.
    ''' </summary>
    Private lcontinua As Boolean
    Private _TipoBaja As String
    Private _ClasificacionBaja As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shows the form before the catalogs load, then builds the grid columns and fills the combos
    ''' with the change handlers muted.
    ''' </summary>
    Private Sub NC650011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            lcontinua = False
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC650011_Load : " & ex.Message)
        End Try

    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Setting dtpBaja here also fires its ValueChanged handler, which sets the re-entry date to
    ''' one day later. If the user has no companies, every input is disabled rather than left bound
    ''' to an empty list.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtpBaja.Value = Now
        dtpReingreso.Value = Now.AddDays(1)
        TabControl1.SelectedIndex = 0
        TabControl1.SelectedIndex = 0
        cmbAntiguedad.SelectedIndex = 0
        cmbOperacion.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0

        Try

            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then

                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' With lcontinua still False, this selection does not trigger FiltraPorEmpresa, so
                ' the call is made explicitly below.
                cmbEmpresa.SelectedIndex = 0

                HabilitaDesa(True)
                FiltraPorEmpresa()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub
    Private Sub HabilitaDesa(ByVal Valor As Boolean)

        cmbEmpresa.Enabled = Valor
        cmbOperacion.Enabled = Valor
        cmbSucursal1.Enabled = Valor
        cmbRegPat1.Enabled = Valor
        dtpBaja.Enabled = Valor
        cmbPersonal.Enabled = Valor

        cmbSucursal2.Enabled = Valor
        cmbRegPat2.Enabled = Valor
        dtpReingreso.Enabled = Valor
        cmbAntiguedad.Enabled = Valor
        btnAceptar.Enabled = Valor
        dgDatos.Enabled = Valor
        chkAplica.Enabled = Valor
        btnAfectar.Enabled = Valor

    End Sub
    ''' <summary>
    ''' Rebuilds every company-dependent list. Each combo is unbound before it is rebound so that it
    ''' drops any old table, and lcontinua is re-enabled only at the end, followed by one
    ''' registration refresh for the selected branches.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        lcontinua = False

        _FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)

        dtSUCURSALES1 = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _FiltroEmpresa)
        dtSUCURSALES2 = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, _FiltroEmpresa)

        dtREGPATRONALES1 = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login.Trim, _FiltroEmpresa)
        dtREGPATRONALES2 = CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login.Trim, _FiltroEmpresa)

        dtMOTIVOS = CLS_CATALOGOS.GetCatalogoMotivoBaja2(_FiltroEmpresa)
        cmbTipoBaja.DataSource = dtMOTIVOS
        cmbTipoBaja.DisplayMember = "descripcion"
        cmbTipoBaja.ValueMember = "clave"
        ' The handler of this combo is muted, so the classification list is refreshed explicitly
        ' on the next line.
        cmbTipoBaja.SelectedIndex = 0

        FiltraClasificacionBaja()
        _ClasificacionBaja = CType(cmbClasificacion.SelectedValue, String)

        cmbSucursal1.DataSource = Nothing
        cmbSucursal2.DataSource = Nothing
        cmbRegPat1.DataSource = Nothing
        cmbRegPat2.DataSource = Nothing

        cmbSucursal1.DataSource = dtSUCURSALES1
        cmbSucursal1.DisplayMember = "DES_SUCURSAL"
        cmbSucursal1.ValueMember = "CLAVE_SUCURSAL"
        cmbSucursal1.SelectedIndex = 0

        cmbSucursal2.DataSource = dtSUCURSALES2
        cmbSucursal2.DisplayMember = "DES_SUCURSAL"
        cmbSucursal2.ValueMember = "CLAVE_SUCURSAL"
        cmbSucursal2.SelectedIndex = 0

        cmbRegPat1.DataSource = dtREGPATRONALES1
        cmbRegPat1.DisplayMember = "descripcion_registro"
        cmbRegPat1.ValueMember = "registro_patronal"
        cmbRegPat1.SelectedIndex = 0
        ' The leave registration is not picked by hand; TomaValorRegistroPat1 always derives it
        ' from the leave branch.
        cmbRegPat1.Enabled = False
        cmbRegPat2.DataSource = dtREGPATRONALES2
        cmbRegPat2.DisplayMember = "descripcion_registro"
        cmbRegPat2.ValueMember = "registro_patronal"
        cmbRegPat2.SelectedIndex = 0
        lcontinua = True
        tomaValores()
    End Sub

    ''' <summary>
    ''' Reloads the classifications for the current company and reason. If the catalog comes back
    ''' empty, the combo is unbound and disabled and the stored classification is cleared.
    ''' </summary>
    Private Sub FiltraClasificacionBaja()
        _TipoBaja = CType(cmbTipoBaja.SelectedValue, String)

        dtCLASIFICACION = CLS_CATALOGOS.GetCatalogoClasificacionBaja2(_FiltroEmpresa, _TipoBaja.Trim)
        If Not dtCLASIFICACION Is Nothing AndAlso dtCLASIFICACION.Rows.Count > 0 Then
            cmbClasificacion.DataSource = dtCLASIFICACION
            cmbClasificacion.DisplayMember = "descripcion"
            cmbClasificacion.ValueMember = "clave"
            cmbClasificacion.SelectedIndex = 0
            cmbClasificacion.Enabled = True
        Else
            cmbClasificacion.DataSource = Nothing
            cmbClasificacion.Enabled = False
            _ClasificacionBaja = ""

        End If
    End Sub
    ''' <summary>
    ''' The operation and personnel combos are passed by index, not by text, while the antiquity
    ''' choice is passed as its trimmed display text. The re-entry branch and registration are sent
    ''' even when the operation does not use them.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            Dim strAConsiderar, strSucursal, strRegistro1, strRegistro2 As String

            strAConsiderar = cmbAntiguedad.Text.Trim
            strSucursal = CType(cmbSucursal1.SelectedValue, String)
            strRegistro1 = CType(cmbRegPat1.SelectedValue, String)
            strRegistro2 = CType(cmbRegPat2.SelectedValue, String)

            dtPERSONAL = CLS_GENERAL.GetTrabajadoresMovsMasivos(_FiltroEmpresa, cmbOperacion.SelectedIndex, strSucursal.Trim,
            cmbPersonal.SelectedIndex, strAConsiderar, dtpBaja.Value,
            dtpReingreso.Value, CType(cmbSucursal2.SelectedValue, String), gUSUARIO.Login, strRegistro1.Trim, strRegistro2.Trim)

            chkAplica.Enabled = False

            If Not dtPERSONAL Is Nothing AndAlso dtPERSONAL.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtPERSONAL
                ' The count is formatted with group separators, so 1234 rows shows as "1,234",
                ' using the current culture's separator.
                Label9.Text = "Empleados : " & Format(dtPERSONAL.Rows.Count, "##,##0")
                dgDatos.Select(0)
                btnAfectar.Enabled = True
                chkAplica.Enabled = True
                ' Cleared first so that CheckedChanged always fires and marks every row, even
                ' when the box was already checked from an earlier search.
                chkAplica.Checked = False
                chkAplica.Checked = True
            Else
                Label9.Text = "Empleados : 0"
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnAfectar.Enabled = False
            End If

            ' Moves to the second tab, where the result grid is shown, whether or not any worker
            ' was found.
            TabControl1.SelectedIndex = 1

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Index 0 turns off the second group box and the re-entry branch. Any other index turns them
    ''' on and starts the re-entry branch from the same branch as the leave, with both registrations
    ''' refreshed.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        If cmbOperacion.SelectedIndex = 0 Then
            GroupBox2.Enabled = False
            cmbSucursal2.Enabled = False
        Else
            GroupBox2.Enabled = True
            cmbSucursal2.Enabled = True
            cmbSucursal2.SelectedValue = cmbSucursal1.SelectedValue
            tomaValores()
        End If
    End Sub
    ''' <summary>
    ''' Copies the leave branch into the re-entry branch. That assignment fires the second combo's
    ''' handler, which refreshes the registrations again.
    ''' </summary>
    Private Sub cmbSucursal1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSucursal1.SelectedIndexChanged
        If lcontinua Then
            If Not dtSUCURSALES2 Is Nothing AndAlso dtSUCURSALES2.Rows.Count > 0 Then
                cmbSucursal2.SelectedValue = cmbSucursal1.SelectedValue
            End If
            tomaValores()

        End If

    End Sub


    ''' <summary>
    ''' Any change to the leave date resets the re-entry date to the next day, overwriting a
    ''' re-entry date chosen earlier.
    ''' </summary>
    Private Sub dtpBaja_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpBaja.ValueChanged
        dtpReingreso.Value = dtpBaja.Value.AddDays(1)
    End Sub

    ''' <summary>
    ''' Runs only when the calendar drop-down closes. A re-entry date earlier than the leave date is
    ''' rejected and reset to leave plus one day; an equal date is accepted.
    ''' </summary>
    Private Sub dtpReingreso_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpReingreso.CloseUp
        If dtpReingreso.Value < dtpBaja.Value Then
            MessageBox.Show("La fecha de reingreso no puede ser menor a la baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dtpReingreso.Value = dtpBaja.Value.AddDays(1)
        End If
    End Sub

    ''' <summary>
    ''' Adds the three column styles to the grid's first existing table style. Because the style is
    ''' read-only, the Aplicar column at index 2 is toggled by dgDatos_Click rather than by editing.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim newGrid1 As DataGridTableStyle
            Dim newColumn1 As DataGridTextBoxColumn
            Dim newColumn2 As DataGridBoolColumn

            dgDatos.AllowNavigation = True
            newGrid1 = dgDatos.TableStyles.Item(0)

            newColumn1 = New DataGridTextBoxColumn
            newColumn1.MappingName = "clave_trabajador"
            newColumn1.HeaderText = "Clave"
            newColumn1.Alignment = HorizontalAlignment.Left
            newColumn1.Width = 80
            newGrid1.GridColumnStyles.Add(newColumn1)

            newColumn1 = New DataGridTextBoxColumn
            newColumn1.MappingName = "nombre"
            newColumn1.HeaderText = "Nombre"
            newColumn1.Alignment = HorizontalAlignment.Left
            newColumn1.Width = 332
            newColumn1.NullText = ""
            newGrid1.GridColumnStyles.Add(newColumn1)

            newColumn2 = New DataGridBoolColumn
            newColumn2.MappingName = "aplica"
            newColumn2.HeaderText = "Aplicar"
            newColumn2.Alignment = HorizontalAlignment.Center
            newColumn2.Width = 57
            ' A null aplica value shows as unchecked.
            newColumn2.NullText = False

            newGrid1.GridColumnStyles.Add(newColumn2)

            newGrid1.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends every flagged worker one at a time with "M", then makes a single "A" call carrying the
    ''' reason and classification, so the per-worker calls must come first. An empty classification
    ''' is sent as "" instead of Nothing.
    ''' </summary>
    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Dim nCveTrabajador As String

        For Each dr As DataRow In DirectCast(dgDatos.DataSource, DataTable).Rows

            If dr("APLICA") = "True" Then

                nCveTrabajador = dr("CLAVE_TRABAJADOR")
                CLS_GENERAL.ActualizaTrabajadoresMovsMasivos("M", nCveTrabajador.Trim, "", "")

            End If
        Next

        _TipoBaja = CType(cmbTipoBaja.SelectedValue, String)
        _ClasificacionBaja = CType(cmbClasificacion.SelectedValue, String)
        If _ClasificacionBaja Is Nothing Then _ClasificacionBaja = ""

        CLS_GENERAL.ActualizaTrabajadoresMovsMasivos("A", "", _TipoBaja.Trim, _ClasificacionBaja.Trim)
        ' The audit entry is written after the updates. A failure in it is only shown in a message
        ' and does not undo the movements.
        CreaBitacora()
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        btnAfectar.Enabled = False

        MessageBox.Show("Movimientos Afectados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Only a click whose current cell is in column 2 flips that row's flag and rechecks the apply
    ''' button. Any click then reselects the whole current row.
    ''' </summary>
    Private Sub dgDatos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.Click
        Dim cCell As DataGridCell
        cCell.RowNumber = dgDatos.CurrentRowIndex
        cCell.ColumnNumber = 2
        If dgDatos.CurrentCell.ColumnNumber = 2 Then

            If dgDatos.Item(cCell.RowNumber, 2) = True Then
                dgDatos.Item(cCell.RowNumber, 2) = False
            Else
                dgDatos.Item(cCell.RowNumber, 2) = True
            End If
            ValidaRegChacados()
        End If
        dgDatos.Select(dgDatos.CurrentRowIndex)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the selected leave branch in its own table and selects that branch's
    ''' registro_patronal in cmbRegPat1. If no branch row matches the key, indexing the empty Select
    ''' result with (0) throws.
    ''' </summary>
    Private Sub TomaValorRegistroPat1()
        Dim strSucursal As String
        Dim strRegistro As String

        strSucursal = CType(cmbSucursal1.SelectedValue, String)

        strRegistro = Trim(CType((dtSUCURSALES1.Select("CLAVE_SUCURSAL ='" & strSucursal.Trim & "'")(0))("registro_patronal"), String))
        cmbRegPat1.SelectedValue = strRegistro
    End Sub

    ''' <summary>
    ''' The same lookup as TomaValorRegistroPat1, using the re-entry branch and its own table and
    ''' combo.
    ''' </summary>
    Private Sub TomaValorRegistroPat2()
        Dim strSucursal As String
        Dim strRegistro As String

        strSucursal = CType(cmbSucursal2.SelectedValue, String)

        strRegistro = Trim(CType((dtSUCURSALES2.Select("CLAVE_SUCURSAL ='" & strSucursal.Trim & "'")(0))("registro_patronal"), String))
        cmbRegPat2.SelectedValue = strRegistro

    End Sub

    Private Sub tomaValores()
        TomaValorRegistroPat1()
        TomaValorRegistroPat2()
    End Sub

    Private Sub cmbSucursal2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSucursal2.SelectedIndexChanged
        If lcontinua Then tomaValores()
    End Sub

    ''' <summary>
    ''' Sets every row's flag to the checkbox state, then recomputes whether applying is allowed.
    ''' With no grid data it does nothing.
    ''' </summary>
    Private Sub chkAplica_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAplica.CheckedChanged
        If dgDatos.DataSource Is Nothing Then Exit Sub

        For Each dr As DataRow In DirectCast(dgDatos.DataSource, DataTable).Rows
            dr("APLICA") = chkAplica.Checked
        Next
        ValidaRegChacados()
    End Sub

    ''' <summary>
    ''' Counts the flagged rows and enables the apply button only when at least one is flagged; for
    ''' example, unchecking all three of three rows disables it.
    ''' </summary>
    Private Sub ValidaRegChacados()
        Dim nRegistros As Int32 = 0
        For Each dr As DataRow In DirectCast(dgDatos.DataSource, DataTable).Rows
            If dr("APLICA") = "True" Then
                nRegistros = nRegistros + 1
            End If
        Next
        btnAfectar.Enabled = IIf(nRegistros > 0, True, False)
    End Sub
    ''' <summary>
    ''' Builds a readable summary of the chosen filters and adds the re-entry fields only when
    ''' operation index 1 is selected. It then stores the date, the 24-hour time, the login, the
    ''' executable path with the form name, and the machine name.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim ousuario As New CLS_PARAMETROS
            Dim strAccion As String

            strAccion = "MOVIMIENTOS MASIVOS, Operacion : " & cmbOperacion.Text.Trim
            strAccion = strAccion & ", Sucursal Baja : " & cmbSucursal1.Text.Trim
            strAccion = strAccion & ", Registro Patronal Baja : " & cmbRegPat1.Text.Trim
            strAccion = strAccion & ", Fecha Baja : " & dtpBaja.Value.ToString.Trim
            strAccion = strAccion & ", Personal : " & cmbPersonal.Text.Trim
            If cmbOperacion.SelectedIndex = 1 Then
                strAccion = strAccion & ", Sucursal Re-Ingreso : " & cmbSucursal2.Text.Trim
                strAccion = strAccion & ", Registro Patronal Re-Ingreso : " & cmbRegPat2.Text.Trim
                strAccion = strAccion & ", Fecha Re-Ingreso : " & dtpReingreso.Value.ToString.Trim
                strAccion = strAccion & ", Respeta Antiguedad : " & cmbAntiguedad.Text.Trim
            End If
            ' Mid keeps at most the first 4000 characters; shorter text passes through unchanged.
            strAccion = Mid(strAccion, 1, 4000)

            '-----------------------------------------
            ' DATOS DE ACCESOS PRINCIPALES
            '-----------------------------------------
            ousuario.Bita_Fecha = Now.Date
            ousuario.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ousuario.Bita_Usuario = gUSUARIO.Login.Trim
            ousuario.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            ousuario.Bita_Descripcion = strAccion
            ousuario.Bita_NombrePc = Environ("COMPUTERNAME")

            ousuario.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloading the classifications runs only after setup, because during rebinding
    ''' FiltraPorEmpresa already does it itself.
    ''' </summary>
    Private Sub cmbTipoBaja_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoBaja.SelectedIndexChanged
        If lcontinua Then
            _TipoBaja = CType(cmbTipoBaja.SelectedValue, String)
            FiltraClasificacionBaja()
        End If

    End Sub

End Class
End Namespace
