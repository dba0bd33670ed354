' A Windows Forms screen that lists contract records for a date range, filtered by company,
' document type and the branches and worker types checked in two lists. The user can change a
' row's print flag and print a report. On load it sets the grid column styles and fills the
' company and document-type combos. FiltraPorEmpresa then loads the branch and worker-type lists
' for the selected company, checks every item and calls ConsultaMasiva. ConsultaMasiva turns the
' checked keys into quoted list strings and rebinds the grid through GetCatalogoHistorico.
' Printing first passes each row flagged SI to CargaTrabajadoresContrato and then opens the report
' file of the chosen document type.
Imports System.Data.SqlClient
Namespace ZALBENO.CAPTURAS
Public Class NC430013
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Result of the last history query and the grid's data source; CargaTrabajadores2 reads it
    ''' back through dgHistoricos.DataSource.
    ''' </summary>
    Dim dtHISTORICO As DataTable
    Dim dtDOCUMENTOSVAR As DataTable
    Dim dtPROPIEDADES As DataTable
    Dim dtEMPRESA As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    ''' <summary>
    ''' ID of the row whose print flag is being edited; btnEditar2 sets it from hidden column 0 and
    ''' btnActualizar2 saves against it.
    ''' </summary>
    Dim nID As Integer
    Dim lEditar As Boolean = False
    ''' <summary>
    ''' Set only at the end of Load, so the document-type handler ignores the SelectedIndexChanged
    ''' events raised while the combo is being bound.
    ''' </summary>
    Dim lCargado As Boolean = False
    ''' <summary>
    ''' Gates the company-change and list LostFocus handlers in the same way, so the query runs once
    ''' at load through the explicit FiltraPorEmpresa call.
    ''' </summary>
    Dim lContinua As Boolean = False

    ''' <summary>
    ''' True when no document types were returned; it disables the filter and action controls and
    ''' makes ConsultaMasiva skip querying.
    ''' </summary>
    Dim _ErrorDoc As Boolean
    ''' <summary>
    ''' Key and properties of the selected document type, filled by TomaCveDocumento; _RUTA is the
    ''' report file path used by ImprimeDocumento.
    ''' </summary>
    Dim _CVEDOCUMENTO As String
    Dim _DESCRIPCION As String
    Dim _RUTA As String
    Dim _CATEGORIA As Integer

    Private FiltroEmpresa As String
    ''' <summary>
    ''' Filter strings built by PreparaFiltro, shaped like ('01','03'), or ('') when nothing is
    ''' checked.
    ''' </summary>
    Dim FiltroCadenaSucursal As String
    Dim FiltroCadenaTipoTrabajador As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Order matters: the table style must exist before the grid is bound, and
    ''' SetCatalogosGenerales_ must set _CVEDOCUMENTO and _ErrorDoc before FiltraPorEmpresa runs the
    ''' first query.
    ''' </summary>
    Private Sub NC430013_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Panel4 is the small editor for a row's print flag; it stays hidden until btnEditar2 is
        ' pressed.
        Me.Panel4.Visible = False

        Me.dtpFechaInicial.Value = DateTime.Now
        Me.dtpFechaFinal.Value = DateTime.Now

        SetTableStyleHistorico_()
        SetCatalogosGenerales_()

        FiltraPorEmpresa()

        lCargado = True

        lContinua = True
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' When the profile returns no companies, the combo is left unbound and SelectedIndex is
        ' not set.
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        If Not dtEMPRESA Is Nothing Then
            If dtEMPRESA.Rows.Count > 0 Then
                Me.cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
            End If
        End If

        dtDOCUMENTOSVAR = CLS_GENERAL.GetCatalogoDocumentosVarios("CE")

        ' TomaCveDocumento runs only when at least one type exists, so _CVEDOCUMENTO is set
        ' whenever _ErrorDoc is False.
        If Not dtDOCUMENTOSVAR Is Nothing AndAlso dtDOCUMENTOSVAR.Rows.Count > 0 Then
            cmbTipoDocumento.DataSource = dtDOCUMENTOSVAR
            cmbTipoDocumento.DisplayMember = "descripcion"
            cmbTipoDocumento.ValueMember = "clave"
            cmbTipoDocumento.SelectedIndex = 0

            TomaCveDocumento()

            _ErrorDoc = False
        Else
            _ErrorDoc = True
        End If

        btnEditar2.Enabled = Not _ErrorDoc
        btnImprime2.Enabled = Not _ErrorDoc
        chkSucursales.Enabled = Not _ErrorDoc
        chkTipoTrabajador.Enabled = Not _ErrorDoc
        btnSeleccion2.Enabled = Not _ErrorDoc
        btnSeleccion3.Enabled = Not _ErrorDoc
        cmbTipoDocumento.Enabled = Not _ErrorDoc
        dtpFechaInicial.Enabled = Not _ErrorDoc
        dtpFechaFinal.Enabled = Not _ErrorDoc
    End Sub
    Private Sub FiltraPorEmpresa()
        ' The selected row's CLAVE_COMPANIA; the branch and worker-type catalogs are both loaded
        ' for it.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        ' Rebinding replaces the previous company's items, and infoLstconceptos checks all of
        ' them, so the first query after a company change covers every branch and worker type.
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        ConsultaMasiva()

    End Sub
    Private Sub ConsultaMasiva()
        If _ErrorDoc = False Then
            PreparaFiltro()

            GetCatalogoHistorico()
        End If
    End Sub
    Public Sub GetCatalogoHistorico()
        ' All filters are passed trimmed; the date pickers are passed as they stand.
        dtHISTORICO = CLS_CONTRATOS.GetHistoricoConsultaContratos(dtpFechaInicial.Value, dtpFechaFinal.Value, FiltroCadenaSucursal.Trim(), FiltroCadenaTipoTrabajador.Trim(), FiltroEmpresa.Trim(), _CVEDOCUMENTO.Trim())

        Me.Label11.Text = "Empleados : " & dtHISTORICO.Rows.Count

        ' When nothing matches, the grid is disabled and unbound, so btnEditar2 sees
        ' CurrentRowIndex -1 and CargaTrabajadores2 returns at once.
        If dtHISTORICO.DefaultView.Count > 0 Then
            dgHistoricos.Enabled = True
            dgHistoricos.DataSource = dtHISTORICO
            ' Highlights the first row so a row is already current for editing.
            dgHistoricos.Select(0)
        Else
            dgHistoricos.Enabled = False
            dgHistoricos.DataSource = Nothing
        End If

    End Sub

    Private Sub NC430013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same as Tab.
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub dgs_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgHistoricos.CurrentCellChanged
        If sender Is Me.dgHistoricos Then
            ' Only this grid is wired to the handler; the check keeps it tied to dgHistoricos.
            CurrentCellChanged(dgHistoricos)
        End If
    End Sub
    Private Sub SetTableStyleHistorico_()
        Try

            ' Column order is relied on elsewhere: index 0 is ID and index 8 is IMPRIME, read and
            ' written by position through dgHistoricos.Item.
            With tsConsulta
                Dim nTextBoxColumn As DataGridTextBoxColumn
                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "ID"
                nTextBoxColumn.HeaderText = "Id"
                nTextBoxColumn.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID while it stays column 0, where btnEditar2 reads it.
                nTextBoxColumn.Width = 0
                nTextBoxColumn.NullText = ""
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "CLAVE_TRABAJADOR"
                nTextBoxColumn.HeaderText = "Clave"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 70
                nTextBoxColumn.NullText = ""
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "nombre_completo"
                nTextBoxColumn.HeaderText = "Nombre"
                nTextBoxColumn.Alignment = HorizontalAlignment.Left
                nTextBoxColumn.Width = 248
                nTextBoxColumn.NullText = ""
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "fecha_alta"
                nTextBoxColumn.HeaderText = "Alta/Reing."
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 80
                nTextBoxColumn.NullText = ""
                nTextBoxColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "fecha_vencimiento"
                nTextBoxColumn.HeaderText = "Vencimiento"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 90
                nTextBoxColumn.NullText = ""
                nTextBoxColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "fecha_inicio"
                nTextBoxColumn.HeaderText = "F. Inicio"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 80
                nTextBoxColumn.NullText = ""
                nTextBoxColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "duracion"
                nTextBoxColumn.HeaderText = "Duracion"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 75
                nTextBoxColumn.NullText = ""
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                nTextBoxColumn.MappingName = "fecha_final"
                nTextBoxColumn.HeaderText = "F. Final"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 80
                nTextBoxColumn.NullText = ""
                nTextBoxColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(nTextBoxColumn)

                nTextBoxColumn = New DataGridTextBoxColumn
                ' Ninth style, index 8; it holds the SI/NO print flag.
                nTextBoxColumn.MappingName = "IMPRIME"
                nTextBoxColumn.HeaderText = "Imprimir"
                nTextBoxColumn.Alignment = HorizontalAlignment.Center
                nTextBoxColumn.Width = 55
                nTextBoxColumn.NullText = ""
                .GridColumnStyles.Add(nTextBoxColumn)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleHistorico_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the current cell to column 0 of the same row and selects that whole row, so a click on
    ''' any cell highlights the full record.
    ''' </summary>
    Private Sub CurrentCellChanged(ByVal dg As DataGrid)
        Dim myCell As DataGridCell = New DataGridCell
        myCell.RowNumber = dg.CurrentRowIndex
        myCell.ColumnNumber = 0
        dg.CurrentCell = myCell
        dg.Select(myCell.RowNumber)
    End Sub
    Private Sub TomaCveDocumento()
        _CVEDOCUMENTO = CStr(Me.cmbTipoDocumento.SelectedValue)

        dtPROPIEDADES = CLS_GENERAL.GetPropiedadesDocumento(_CVEDOCUMENTO)

        ' When no property row matches, _DESCRIPCION, _RUTA and _CATEGORIA keep the values of the
        ' previous selection.
        Dim drec As DataRow() = dtPROPIEDADES.Select("clave='" & _CVEDOCUMENTO.Trim & "'")
        If drec.Length > 0 Then
            _DESCRIPCION = Trim(CStr(drec(0).Item("descripcion")))
            _RUTA = Trim(CStr(drec(0).Item("ruta")))
            _CATEGORIA = CInt(drec(0).Item("categoria"))
        End If
    End Sub

    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        ' Reads the new type's properties before requerying, because the query filters on
        ' _CVEDOCUMENTO.
        If lCargado Then
            TomaCveDocumento()
            ConsultaMasiva()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the range ordered. If start is set to the 10th while end is the 5th, end becomes the
    ''' 10th. If end is set before start, the second check pulls start down to it.
    ''' </summary>
    Private Sub dtpFechaInicial_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.CloseUp, dtpFechaFinal.CloseUp

        If sender Is dtpFechaInicial AndAlso dtpFechaInicial.Value > dtpFechaFinal.Value Then
            dtpFechaFinal.Value = dtpFechaInicial.Value
        End If

        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaInicial.Value = dtpFechaFinal.Value
        End If

        ConsultaMasiva()
    End Sub
    ''' <summary>
    ''' Binds a checked list and checks every item; it has no Return, so callers use it as a
    ''' procedure.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

        CheckListItems_(clb)     ' estara seleccionada todo 
    End Function
    Private Sub btnSeleccion2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        End If
        ' Requeries after each toggle so the grid follows the new selection.
        ConsultaMasiva()
    End Sub
    ''' <summary>
    ''' Toggles on the first letter of the button text. "S", or an empty selection, checks all and
    ''' turns "Seleccionar" into "Deseleccionar". Otherwise it unchecks all and turns "Des" back
    ''' into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letrero As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or letrero = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
            Exit Sub
        End If

        UnCheckListItems_(chkList)
        boton.Text = boton.Text.Replace("Des", "S")
    End Sub
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim indice As Integer
        For indice = 0 To chkList.Items.Count - 1
            ' Both calls set the same checked state for the item at this index.
            chkList.SetItemCheckState(indice, CheckState.Checked)
            chkList.SetItemChecked(indice, True)
        Next indice
    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim indice As Integer
        For indice = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(indice, CheckState.Unchecked)
            chkList.SetItemChecked(indice, False)
        Next indice
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    ''' <summary>
    ''' Builds each filter from the checked keys. Checked values 01 and 03 give ('01','03'); no
    ''' checked items give ('') so the query still receives a well-formed list.
    ''' </summary>
    Private Sub PreparaFiltro()
        Me.FiltroCadenaSucursal = ""
        Me.FiltroCadenaTipoTrabajador = ""

        Dim whichSucursales As CheckedListBox.CheckedItemCollection = Me.chkSucursales.CheckedItems
        Dim whichTrabajador As CheckedListBox.CheckedItemCollection = Me.chkTipoTrabajador.CheckedItems

        Dim nCadena As String
        Dim i As Integer

        If whichSucursales.Count > 0 Then
            Me.FiltroCadenaSucursal = "("
            For i = 0 To whichSucursales.Count - 1
                ' The value is read by making the checked item the selected one and then taking
                ' SelectedValue; this leaves the list's selection on the last checked item.
                Me.chkSucursales.SelectedItem = whichSucursales(i)
                nCadena = Me.chkSucursales.SelectedValue.ToString.Trim
                Me.FiltroCadenaSucursal &= "'" & nCadena & "'"
                If i < whichSucursales.Count - 1 Then
                    Me.FiltroCadenaSucursal &= ","
                End If
            Next
            Me.FiltroCadenaSucursal &= ")"
        Else
            Me.FiltroCadenaSucursal = "('')"
        End If

        If whichTrabajador.Count > 0 Then
            Me.FiltroCadenaTipoTrabajador = "("
            For i = 0 To whichTrabajador.Count - 1
                Me.chkTipoTrabajador.SelectedItem = whichTrabajador(i)
                nCadena = Me.chkTipoTrabajador.SelectedValue.ToString.Trim
                Me.FiltroCadenaTipoTrabajador &= "'" & nCadena & "'"
                If i < whichTrabajador.Count - 1 Then
                    Me.FiltroCadenaTipoTrabajador &= ","
                End If
            Next
            Me.FiltroCadenaTipoTrabajador &= ")"
        Else
            Me.FiltroCadenaTipoTrabajador = "('')"
        End If
    End Sub

    ''' <summary>
    ''' Checking items does not requery by itself; the query reruns when either list loses focus.
    ''' </summary>
    Private Sub chkSucursales_LostFocus(sender As Object, e As EventArgs) Handles chkTipoTrabajador.LostFocus, chkSucursales.LostFocus
        If lContinua Then
            ConsultaMasiva()
        End If
    End Sub

    Private Sub btnEditar2_Click(sender As Object, e As EventArgs) Handles btnEditar2.Click

        ' -1 when the grid has no rows.
        If dgHistoricos.CurrentRowIndex < 0 Then Exit Sub
        nID = dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 0)

        Dim cImprime As String = dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 8)
        ' "NO" selects the first combo entry and any other value selects the second.
        cmbImprimir.SelectedIndex = IIf(cImprime = "NO", 0, 1)

        Panel4.Visible = True
        cmbImprimir.Focus()
    End Sub
    Private Sub btnCancelar2_Click(sender As Object, e As EventArgs) Handles btnCancelar2.Click
        Panel4.Visible = False
    End Sub
    Private Sub btnActualizar2_Click(sender As Object, e As EventArgs) Handles btnActualizar2.Click
        Try
            ' Saves the flag, then writes the same text into grid column 8, so CargaTrabajadores2
            ' sees the change without a requery.
            CLS_CONTRATOS.ActualizaImprimeVencimientos(nID, Me.cmbImprimir.Text.Trim)
            dgHistoricos.Item(dgHistoricos.CurrentRowIndex, 8) = Me.cmbImprimir.Text.Trim
            Panel4.Visible = False
            dgHistoricos.Focus()

        Catch ex As Exception
            MessageBox.Show("btnActualizar2_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub ImprimeDocumento()
        Try

            If MessageBox.Show("¿Desea Imprimir los Contratos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                ' The form is disabled while the report opens; Finally re-enables it after an
                ' error and also when the user answers No.
                Me.Enabled = False

                'NO BORRAR ... SIRVE PARA VISUALIZAR
                If Dir(_RUTA) <> "" Then

                    Dim rReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument

                    rReport.Load(_RUTA, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                    Dim Visor As New CR_VISOR

                    ' The viewer's logon routine gets the report before it is assigned as the
                    ' source and shown.
                    Call Visor.ReporteLogon(rReport)

                    'Se deben de incluir las lineas siguientes para visualizar el reporte
                    Visor.crvVisor.ReportSource = rReport
                    Visor.ShowDialog()
                    ' The viewer and report are released only after the modal dialog closes.
                    Visor.Dispose()
                    rReport.Close()
                    rReport.Dispose()

                Else
                    MessageBox.Show("No existe el documento seleccionado ... el documento no se imprimira", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("ImprimeDocumento : " + ex.Message)
        Finally
            Me.Enabled = True
        End Try

    End Sub
    Private Sub btnImprime2_Click(sender As Object, e As EventArgs) Handles btnImprime2.Click
        ' Rows are loaded before the user is asked whether to print, so they are loaded even if
        ' the answer is No.
        CargaTrabajadores2()
        ImprimeDocumento()
    End Sub
    ''' <summary>
    ''' Sends every grid row flagged SI to CargaTrabajadoresContrato. The first call gets "S" and
    ''' later calls get "N": rows SI, NO, SI give calls with "S" and then "N". It always returns 0,
    ''' and the local nID hides the form field.
    ''' </summary>
    Function CargaTrabajadores2() As Integer
        Dim lPrimero As String = "S"
        Dim nCveTrabajador As String
        Dim nID As Integer

        If dgHistoricos.DataSource Is Nothing Then Return 0
        ' Uses the grid's bound table, which is dtHISTORICO from the last query.
        For Each row As DataRow In CType(dgHistoricos.DataSource(), DataTable).Rows
            If CStr(row("IMPRIME")).Trim = "SI" Then
                nCveTrabajador = CStr(row("CLAVE_TRABAJADOR"))
                nID = CInt(row("ID"))
                CLS_CONTRATOS.CargaTrabajadoresContrato(nCveTrabajador.Trim, nID, lPrimero, "")
                lPrimero = "N"
            End If
        Next

        Return 0
    End Function
    Private Sub btnSalir2_Click(sender As Object, e As EventArgs) Handles btnSalir2.Click
        ' Disposing the form closes the window.
        Me.Dispose(True)
    End Sub
End Class
End Namespace
