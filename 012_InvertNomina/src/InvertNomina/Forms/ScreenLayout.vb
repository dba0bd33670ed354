Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' The layout that the menu's plainer screens share: their buttons on the ribbon, a
    ''' row of captioned fields over a grid in the client panel, the company, year and month they
    ''' ask for, and the grid bound to the table that a business class reports.
    ''' </summary>
    Friend Module ScreenLayout
        ''' <summary>Adds a button to the ribbon's first page; a click runs Job, and shows its error.</summary>
        Function AddButton(ByVal Ribbon As RibbonControl, ByVal Caption As String, ByVal Job As Action) As BarButtonItem
            If Ribbon.Pages.Count = 0 Then
                Dim page As New RibbonPage With {.Name = "Principal", .Text = "Principal"}
                page.Groups.Add(New RibbonPageGroup With {.Name = "RibbonPageGroup1"})
                Ribbon.Pages.Add(page)
            End If
            Dim item As New BarButtonItem With {.Caption = Caption}
            AddHandler item.ItemClick, Sub(sender, e) Run(Job)
            Ribbon.Items.Add(item)
            Ribbon.Pages(0).Groups(0).ItemLinks.Add(item)
            Return item
        End Function

        ''' <summary>Runs a screen's job, showing its error in a message.</summary>
        Sub Run(ByVal Job As Action)
            Try
                Cursor.Current = Cursors.WaitCursor
                Job()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>Adds a captioned field to the row of fields atop the panel.</summary>
        Function AddField(Of T As Control)(ByVal Panel As PanelControl, ByVal Caption As String, ByVal Field As T) As T
            Dim row As FlowLayoutPanel = Panel.Controls.OfType(Of FlowLayoutPanel).FirstOrDefault()
            If row Is Nothing Then
                row = New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
                Panel.Controls.Add(row)
            End If
            row.Controls.Add(New LabelControl With {.Text = Caption, .AutoSize = True, .Margin = New Padding(8, 7, 0, 0)})
            If TypeOf Field Is CheckEdit Then Field.Width = 20
            row.Controls.Add(Field)
            Return Field
        End Function

        ''' <summary>Fills the rest of the panel with a grid.</summary>
        Function AddGrid(ByVal Panel As PanelControl) As GridControl
            Dim grid As New GridControl With {.Dock = DockStyle.Fill}
            If Panel.FindForm() IsNot Nothing Then Panel.FindForm().Size = New Size(1000, 600)
            Panel.Controls.Add(grid)
            grid.BringToFront()
            Return grid
        End Function

        ''' <summary>Binds a table to the grid, with a column for each of its fields.</summary>
        Sub Bind(ByVal Grid As GridControl, ByVal Table As DataTable)
            Grid.DataSource = Table
            Grid.MainView = New GridView
        End Sub

        ''' <summary>Shows a step's table (TableValue, or a table in Obj) in the grid, and an error step's message.</summary>
        Sub ShowStep(ByVal Grid As GridControl, ByVal e As CLS_BackgroundResponse)
            If e.Response.StepCustom IsNot Nothing AndAlso e.Response.StepCustom.StartsWith("ERROR") Then
                MessageBox.Show(e.Response.MssgError, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf e.Response.TableValue IsNot Nothing Then
                Bind(Grid, e.Response.TableValue)
            ElseIf TypeOf e.Response.Obj Is DataTable Then
                Bind(Grid, CType(e.Response.Obj, DataTable))
            End If
        End Sub

        ''' <summary>The grid's focused row.</summary>
        Function FocusedRow(ByVal Grid As GridControl) As DataRow
            Dim view = CType(Grid.MainView, GridView)
            Dim row As DataRow = If(view.RowCount > 0 AndAlso view.FocusedRowHandle >= 0, view.GetDataRow(view.FocusedRowHandle), Nothing)
            If row Is Nothing Then Throw New Exception("Seleccione un renglón")
            Return row
        End Function

        ''' <summary>Shows a text (a receipt's XML) in a window of its own.</summary>
        Sub ShowText(ByVal Title As String, ByVal Text As String)
            Using form As New Form With {.Text = Title, .Size = New Size(800, 600)}
                form.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = Text})
                form.ShowDialog()
            End Using
        End Sub

        ''' <summary>A list of the user's companies, as "key - name".</summary>
        Function AddBusiness(ByVal Panel As PanelControl) As ComboBoxEdit
            Dim combo As New ComboBoxEdit With {.Width = 260}
            Run(Sub()
                    For Each row As DataRow In New CLS_ProfileUser_BAL().GetBusiness(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login).Rows
                        combo.Properties.Items.Add(String.Format("{0} - {1}", row("cve153"), row("txt204")))
                    Next
                End Sub)
            If combo.Properties.Items.Count > 0 Then combo.SelectedIndex = 0
            Return AddField(Panel, "Empresa", combo)
        End Function

        ''' <summary>The RFC of the company chosen in the list.</summary>
        Function RFCOf(ByVal Business As ComboBoxEdit) As String
            Dim empresa = New CLS_DatosEmpresasBAL().GetEntity(Business.Text.Split("-"c)(0).Trim)
            If empresa Is Nothing Then Throw New Exception("Seleccione una empresa")
            Return empresa.RFC
        End Function

        ''' <summary>The year, this year to begin with.</summary>
        Function AddYear(ByVal Panel As PanelControl) As TextEdit
            Return AddField(Panel, "Año", New TextEdit With {.Text = CStr(Now.Year), .Width = 60})
        End Function

        ''' <summary>The month, 1 to 12, this month to begin with.</summary>
        Function AddMonth(ByVal Panel As PanelControl) As ComboBoxEdit
            Dim combo As New ComboBoxEdit With {.Width = 60}
            For mes As Integer = 1 To 12
                combo.Properties.Items.Add(mes)
            Next
            combo.SelectedIndex = Now.Month - 1
            Return AddField(Panel, "Mes", combo)
        End Function

        ''' <summary>A file or folder field; its button asks for the file (Filter) or the folder (Filter Nothing).</summary>
        Function AddPath(ByVal Panel As PanelControl, ByVal Caption As String, ByVal Filter As String) As TextEdit
            Dim field = AddField(Panel, Caption, New TextEdit With {.Width = 320})
            Dim browse As New Button With {.Text = "...", .Width = 30}
            AddHandler browse.Click, Sub()
                                         If Filter Is Nothing Then
                                             Using dialog As New FolderBrowserDialog With {.SelectedPath = field.Text}
                                                 If dialog.ShowDialog() = DialogResult.OK Then field.Text = dialog.SelectedPath
                                             End Using
                                         Else
                                             Using dialog As New OpenFileDialog With {.Filter = Filter}
                                                 If dialog.ShowDialog() = DialogResult.OK Then field.Text = dialog.FileName
                                             End Using
                                         End If
                                     End Sub
            field.Parent.Controls.Add(browse)
            Return field
        End Function
    End Module
End Namespace
