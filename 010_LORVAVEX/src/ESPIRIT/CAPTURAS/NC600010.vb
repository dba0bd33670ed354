' Windows Forms screen that lists the cost centers of a chosen company in a DataGrid and drives
' add, edit, delete, Excel export and a help video from it. On load it styles the grid, fills the
' company combo from the current login's catalog, then loads that company's cost centers.
' CveEmpresa and CveCCosto carry the selected company and row between handlers. Add and edit open
' NC600011 modally and then reload everything, restoring the company chosen before. Delete goes
' through CLS_GENERAL and writes an audit entry through CLS_PARAMETROS.
Namespace ESPIRIT.CAPTURAS
Public Class NC600010

    Private dtCENTROCOSTO As New DataTable
    Private dtEMPRESA As New DataTable
    Private bContinua As Boolean = True
    Private txtCurrent As TextBox

    ''' <summary>
    ''' Stays False until load finishes, so the SelectedIndexChanged events raised while the combo
    ''' is first bound do not filter cost centers a second time.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private CveCCosto As String
    Private _desCCosto As String
    Private CveEmpresa As String
    Private Operacion As String
    Private Clave_Concepto As String
    Private _usuario As String
    Private _descripcionBITA As String
    Private _ValorSelec As String
    Private mCENTROC As CLS_GENERAL


    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Private Sub NC600010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            ' From here on, every change of company in the combo re-filters the grid, including
            ' the changes made when the combo is rebound.
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC600010_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try

            ' Companies come from a catalog filtered by the current user's login. When none come
            ' back, HabilitaDesa(False) locks the whole screen.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            If dtEMPRESA IsNot Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                'SE LLENA EL COMBOBOX DE EMPRESAS
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Rebinding always resets the combo to the first company, which is why the add,
                ' edit and delete handlers save _ValorSelec and restore it afterwards.
                cmbEmpresa.SelectedIndex = 0

                HabilitaDesa(True)
                CveEmpresa = cmbEmpresa.SelectedValue

                FiltraCCosto()
            Else
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraCCosto()
        Try
            ' Cost centers are fetched for the trimmed company key. An empty result clears and
            ' disables the grid, but the New button is left as it was.
            dtCENTROCOSTO = CLS_GENERAL.GetCatCentroCosto(CveEmpresa.Trim, "")
            If dtCENTROCOSTO IsNot Nothing AndAlso dtCENTROCOSTO.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtCENTROCOSTO
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            Dim KTS As DataGridTableStyle
            Dim KTB As DataGridTextBoxColumn

            dgDatos.AllowNavigation = True

            ' The first table style must already exist on the grid, because the columns are
            ' appended to it. If it is missing, Item(0) throws and the error is shown in the catch
            ' block.
            KTS = dgDatos.TableStyles.Item(0)

            KTB = New DataGridTextBoxColumn
            With KTB
                ' Mapping names must match the column names of the cost center table; the Excel
                ' export reads values through these same names.
                .MappingName = "cve1"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 60
            End With
            KTS.GridColumnStyles.Add(KTB)

            KTB = New DataGridTextBoxColumn
            With KTB
                .MappingName = "txt1"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 303
                .NullText = ""
            End With
            KTS.GridColumnStyles.Add(KTB)

            KTB = New DataGridTextBoxColumn
            With KTB
                .MappingName = "cve2"
                .HeaderText = "Cuenta"
                .Alignment = HorizontalAlignment.Left
                .Width = 100
                .NullText = ""
            End With
            KTS.GridColumnStyles.Add(KTB)

            KTB = New DataGridTextBoxColumn
            With KTB
                .MappingName = "CVE_FIDEICOMISO"
                .HeaderText = "Fideicomiso"
                .Alignment = HorizontalAlignment.Left
                .Width = 80
                .NullText = ""
            End With
            KTS.GridColumnStyles.Add(KTB)

            KTS.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValor()
        Dim dtENCABEZAT As DataTable
        Dim OCONTRATOS As DataRow

        Try
            dtENCABEZAT = dgDatos.DataSource
            If dtENCABEZAT IsNot Nothing AndAlso dtENCABEZAT.Rows.Count > 0 Then
                ' The current row comes from the grid's CurrencyManager, so it follows the user's
                ' selection even when the grid is sorted. If the grid is empty, CveCCosto and
                ' _desCCosto keep their previous values.
                OCONTRATOS = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                CveCCosto = OCONTRATOS("cve1")
                _desCCosto = OCONTRATOS("txt1")
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Dim f As NC600011

        Operacion = "A" 'ALTA
        _ValorSelec = CveEmpresa.Trim
        ' Operation "A" is passed with an empty cost center key, so NC600011 opens for a new
        ' record in the current company.
        f = New NC600011 With {.Operacion = Operacion.Trim, .CveEmpresa = CveEmpresa.Trim, .cveCcosto = "", .usuario = gUSUARIO.Login}
        f.ShowDialog()
        f.Dispose()
        TomaCatalogo()
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' Also wired to DoubleClick, so double-clicking a row edits it, reading its key through
    ''' TomaValor first.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        Dim f As NC600011

        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E" 'Edicion
        _ValorSelec = CveEmpresa.Trim
        f = New NC600011 With {.Operacion = Operacion.Trim, .CveEmpresa = CveEmpresa.Trim, .cveCcosto = CveCCosto.Trim, .usuario = gUSUARIO.Login}
        f.ShowDialog()
        f.Dispose()
        TomaCatalogo()
        ' Setting SelectedValue raises SelectedIndexChanged, and because lcontinua is True this
        ' re-filters the grid for the restored company.
        cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        mCENTROC = New CLS_GENERAL
        _ValorSelec = CveEmpresa.Trim

        Try
            ' A True result is treated as the cost center still being referenced by departments,
            ' and nothing is logged. Only the False path writes the audit entry and reloads the
            ' grid.
            If mCENTROC.BorraCentroCosto(CveEmpresa.Trim, CveCCosto.Trim) Then
                MessageBox.Show("El Centro de Costo Tiene Referencias en Departamentos, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The audit text records the operation, the company and the key with its
                ' description, for example "..., Centro de Costo: 10-VENTAS".
                _descripcionBITA = "CATALOGO CENTROS DE COSTO, Operacion: BORRAR"
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA += ", Centro de Costo: " & CveCCosto.Trim & "-" & _desCCosto.Trim
                CreaBitacora()
                MessageBox.Show("Centro de Costo Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()


            End If
            cmbEmpresa.SelectedValue = _ValorSelec.Trim
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The other buttons are disabled while Excel is being filled, then turned back on once the
        ' export returns.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim xlscolumnas As Integer
        Dim exc As Object = Nothing
        Dim xlsrenglones As Integer
        Dim orenglones As DataRow
        Dim k As DataGridTableStyle
        Dim kcolumna As DataGridColumnStyle
        ' Both arrays hold indexes 0 to 200, so at most 201 column styles can be exported.
        Dim headers(200), arColumnas(200) As String
        Dim TotColumnas As Integer
        Dim NombreColumna As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Row 1 of the sheet holds the headers and data starts on row 2. Excel columns are
            ' 1-based, hence the +1 below. With the four styles set in SetTableStyle_, the headers
            ' fill A1:D1.
            xlsrenglones = 1
            xlscolumnas = 0
            TotColumnas = 0

            'Toma los nombres de las columnas en el HEADER
            If Not CType(Datos.TableStyles(0), System.Object) Is Nothing Then
                k = CType(Datos.TableStyles(0), System.Object)
                For Each kcolumna In k.GridColumnStyles
                    headers(TotColumnas) = kcolumna.HeaderText
                    arColumnas(TotColumnas) = kcolumna.MappingName
                    TotColumnas += 1
                Next
            End If

            'Crear Libro de Excel
            exc = CreateObject("Excel.Application")
            With exc
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' ENVIA EL ENCABEZADO A EXCEL
            For xlscolumnas = 0 To TotColumnas - 1
                NombreColumna = headers(xlscolumnas)
                exc.Cells(xlsrenglones, xlscolumnas + 1).Value = NombreColumna
            Next
            xlsrenglones += 1

            ' Envia los datos a EXCEL
            For Each orenglones In CType(Datos.DataSource, DataTable).Rows
                xlscolumnas = 1
                For xlscolumnas = 0 To TotColumnas - 1
                    exc.Cells(xlsrenglones, xlscolumnas + 1).Value = orenglones(arColumnas(xlscolumnas).Trim)
                Next
                xlsrenglones += 1
            Next

            ' The workbook is handed to the user by making Excel visible. The Finally block only
            ' releases this process's COM reference.
            exc.Visible = True

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If exc IsNot Nothing Then
                If Runtime.InteropServices.Marshal.IsComObject(exc) Then Runtime.InteropServices.Marshal.ReleaseComObject(exc)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim xlsC As DataGridCell
        ' Whatever cell is clicked, the current cell moves to column 0 of that row and the whole
        ' row is highlighted.
        xlsC.RowNumber = dgDatos.CurrentRowIndex
        xlsC.ColumnNumber = 0
        dgDatos.CurrentCell = xlsC
        dgDatos.Select(xlsC.RowNumber)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraCCosto()
        End If

    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mFechaActual As Date
            Dim mHoraActual As String
            Dim oTab_Usuarios As CLS_PARAMETROS = New CLS_PARAMETROS
            mFechaActual = Now.Date()
            mHoraActual = Format(Now(), "HH:mm:ss")

            ' Only the first 2000 characters of the description are kept.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            oTab_Usuarios.Bita_Fecha = mFechaActual
            oTab_Usuarios.Bita_Hora = mHoraActual
            oTab_Usuarios.Bita_Usuario = gUSUARIO.Login.Trim
            ' The entry records the executable path plus the form name, the login, today's date,
            ' the time as HH:mm:ss and the machine name from the COMPUTERNAME variable.
            oTab_Usuarios.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oTab_Usuarios.Bita_Descripcion = _descripcionBITA
            oTab_Usuarios.Bita_NombrePc = Environ("COMPUTERNAME")

            oTab_Usuarios.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the combo, the grid and all action buttons except Close on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        dgDatos.Enabled = Valor
        btnNuevo.Enabled = Valor
        btnEditar.Enabled = Valor
        btnBorrar.Enabled = Valor
        btnExcel.Enabled = Valor
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Call Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Dim mensaje As String
        Dim nom_archivo As String
        Dim mNameScr As String
        Dim aUrl As String

        Try
            mNameScr = Me.Name.Trim
            nom_archivo = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters of the executable's file name, so "APP.exe" becomes
            ' "APP". The video is then looked up by that name, the form name and the sequence
            ' number.
            nom_archivo = Mid(nom_archivo.Trim, 1, (Len(nom_archivo.Trim) - 4))

            aUrl = CLS_CATALOGOS.GetLinkURLVideo(nom_archivo.Trim, mNameScr.Trim, Secuencia)
            If aUrl.Trim = String.Empty Then
                mensaje = "La Pantalla " & mNameScr.Trim & " no Cuenta con Video de Ayuda."
                MessageBox.Show(mensaje, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ' A non-empty URL is opened in Internet Explorer. Any error, including a failed
                ' lookup, shows only a generic message.
                Dim myProcess As Process = Process.Start("Iexplore.exe", aUrl.Trim)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
