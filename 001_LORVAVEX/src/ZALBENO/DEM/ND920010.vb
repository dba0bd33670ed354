''*******************************************************************************************
'' Aplicación        : DEM_INVETR                                                                          
'' Nombre            : ND920010.vb                                                 
'' Creación          : Octubre 2014                                                             
'' Descripcion       : Captura de Renglones que acceden los Estados Financieros
''                                                                                                
''*******************************************************************************************

Option Explicit On
Imports LORVAVEX.ZALBENO.DEM
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient

Namespace ZALBENO.DEM
Partial Public Class ND920010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the renglones catalog last loaded by SetCatalogosGenerales; it is both the grid's data
    ''' source and the list that ValidaCampos checks for duplicates, so it must be reloaded after
    ''' every insert or delete.
    ''' </summary>
    Dim dtRENGLONES As DataTable

#Region "       Private sub form"
    ''' <summary>
    ''' The table style must be built before the first load so that the grid shows the hidden ID
    ''' column plus the RENGLON and DESCRIPCION columns when the data arrives.
    ''' </summary>
    Private Sub ND920010_Load(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles MyBase.Load

        dtRENGLONES = New DataTable

        ' 344 is the grid height with the capture panel hidden; btnNuevo shrinks it to 288 to make
        ' room for the panel, and LimpiaCampos_ restores it.
        Me.dgDatos.Height = 344
        Me.pnlCaptura.Visible = False

        Call SetTableStyle_()
        Call SetCatalogosGenerales()
    End Sub
    Private Sub ND920010_KeyDown(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter is turned into a Tab move, so the user can step from field to field in the capture
        ' panel with Enter.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub
    ''' <summary>
    ''' Whatever cell the user clicks, the current cell is moved to column 0 of the same row and the
    ''' whole row is highlighted, so the grid behaves as a row selector.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cellCatalogo As New DataGridCell

        cellCatalogo.RowNumber = dgDatos.CurrentRowIndex
        cellCatalogo.ColumnNumber = 0
        dgDatos.CurrentCell = cellCatalogo
        dgDatos.Select(cellCatalogo.RowNumber)
    End Sub
    Private Sub txtRenglon_KeyPress(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRenglon.KeyPress

        ' Each keystroke goes through NumerosMonto; a returned 0 marks the key as handled, so the
        ' character never reaches the box.
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = NumerosMonto(Keyascii, CType(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' Opens the capture panel in front of the shortened grid and puts the cursor in the
        ' renglon box; LimpiaCampos_ undoes each of these steps.
        Me.dgDatos.Height = 288
        Me.pnlCaptura.Visible = True
        Me.pnlCaptura.BringToFront()
        Me.txtRenglon.Focus()
    End Sub
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("¿Desea borrar el Renglon seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Column 0 of the grid is the zero-width column mapped to "ID", so the delete uses
                ' the selected row's key rather than its visible renglon number.
                CLS_DECLARACION.DeleteDeclaracionRenglon((CType(dgDatos.Item(dgDatos.CurrentRowIndex, 0), Integer)))
                Call SetCatalogosGenerales() 'Carga Grid con Registros
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes the window.
        Dispose(True)
    End Sub
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            If ValidaCampos() Then
                ' Runs only after ValidaCampos has confirmed the renglon is numeric, non-empty and
                ' not already loaded; a failure keeps the panel open and returns focus to the
                ' renglon box.
                CLS_DECLARACION.InsertDeclaracionRenglon(CInt(Me.txtRenglon.Text.Trim), Me.txtDescripcion.Text.Trim)
                Call SetCatalogosGenerales() 'Carga Grid con Registros
                Call LimpiaCampos_()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
            Me.txtRenglon.Focus()
        End Try
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Call LimpiaCampos_()
    End Sub
#End Region

#Region "       Private Function / sub"
    ''' <summary>
    ''' An empty result disables both the grid and the delete button and unbinds the grid, so
    ''' btnBorrar can never read a row that does not exist.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtRENGLONES = CLS_DECLARACION.GetCatalogoDeclaracionRenglones

        If dtRENGLONES.Rows.Count > 0 Then
            Me.dgDatos.Enabled = True
            Me.dgDatos.DataSource = dtRENGLONES
            Me.btnBorrar.Enabled = True
            ' Selects the first row after every reload, so a delete always has a current row to
            ' act on.
            Me.dgDatos.Select(0)
        Else
            Me.btnBorrar.Enabled = False
            Me.dgDatos.Enabled = False
            Me.dgDatos.DataSource = Nothing
        End If

    End Sub
    Private Sub SetTableStyle_()
        'Definir Grid
        Try
            With tsRenglones
                Dim ts As New DataGridTextBoxColumn
                ts.MappingName = "ID"
                ts.HeaderText = "Id"
                ts.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID column while keeping it at grid column 0, where btnBorrar
                ' reads it.
                ts.Width = 0
                ts.NullText = ""
                .GridColumnStyles.Add(ts)

                'Renglon
                ts = New DataGridTextBoxColumn
                ts.MappingName = "renglon" 'Campo de la Bas
                ts.HeaderText = "RENGLON" 'Titulo que se muestra
                ts.Alignment = HorizontalAlignment.Center 'Alineacion
                ts.Width = 80
                ts.NullText = ""
                .GridColumnStyles.Add(ts)

                ts = New DataGridTextBoxColumn
                ts.MappingName = "descripcion" 'Campo de la Bas
                ts.HeaderText = "DESCRIPCION" 'Titulo que se muestra
                ts.Alignment = HorizontalAlignment.Left 'Alineacion
                ts.Width = 497
                ts.NullText = ""
                .GridColumnStyles.Add(ts)

                ' The grid is read-only; rows are added only through the capture panel and removed
                ' only through btnBorrar.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
    Public Function ValidaCampos() As Boolean
        If Me.txtRenglon.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el renglon", _
            "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtRenglon.Focus()
            Return False
        ElseIf Me.txtDescripcion.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Descripción", _
            "Presione el botón para continuar", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtDescripcion.Focus()
            Return False
        Else
            ' CInt then CStr normalises the typed value before the lookup, e.g. "007" becomes 7
            ' and then "7", so the filter is renglon = '7' and matches the stored row despite the
            ' leading zeros.
            Dim rowRenglon() As DataRow = Me.dtRENGLONES.Select("renglon = '" & CStr(CInt(Me.txtRenglon.Text.Trim)) & "'")

            If rowRenglon.Length > 0 Then
                MessageBox.Show("El Renglon ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' On a duplicate the renglon box is cleared, but the description is kept for the
                ' next try.
                Me.txtRenglon.Text = ""
                Me.txtRenglon.Focus()
                Return False
            End If
            Return True
        End If
    End Function
    Private Sub LimpiaCampos_()
        ' Resets the form to its browse state, hiding the panel, restoring the grid height and
        ' clearing both boxes; it is used after a save and on cancel.
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgDatos.Height = 344
        Me.dgDatos.Focus()
        Me.txtRenglon.Text = ""
        Me.txtDescripcion.Text = ""
    End Sub
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short

        ' Backspace (8) is let through so the user can correct the entry; the texto argument does
        ' not affect the result.
        If CShort(Keyascii) = 8 Then 'Borrar
            NumerosMonto = Keyascii
        ElseIf InStr("1234567890", Chr(Keyascii)) = 0 Then
            NumerosMonto = 0
        Else : NumerosMonto = Keyascii
        End If
    End Function
    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Exports whatever the grid is bound to at that moment.
        CLS_DECLARACION.ExportaDataGridToExcel(Me.dgDatos)
    End Sub
#End Region

#Region "       Ejecuta vieos"
    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 selects this screen's first help video.
        Call Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Link As String
            Dim Pantalla As String
            Dim Aplicacion As String

            ' The lookup key is the form name plus the executable name without its extension.
            Pantalla = Me.Name.Trim
            Aplicacion = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' The last four characters are dropped, e.g. "App.exe" becomes "App".
            Aplicacion = Mid(Aplicacion.Trim, 1, Len(Aplicacion.Trim) - 4)

            Link = CLS_CATALOGOS.GetLinkURLVideo(Aplicacion.Trim, Pantalla.Trim, Secuencia)

            ' An empty link means no video is registered for this screen and sequence, so a
            ' warning is shown instead of starting the browser.
            If Link.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", Link.Trim)
            Else
                MessageBox.Show("La Pantalla " & Pantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure in the lookup or the browser launch ends up here with a generic message,
            ' and the exception text is not shown.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub
#End Region

End Class
End Namespace
