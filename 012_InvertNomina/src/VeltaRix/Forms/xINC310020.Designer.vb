Namespace VeltaRix.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC310020
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC310020))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemConsultar = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItemExportar = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.GridControlReporte = New DevExpress.XtraGrid.GridControl()
        Me.GridViewReporte = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn9 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn8 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn10 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ComboBoxEditBusiness = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditEjercicio = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditMes = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ComboBoxEjercicio = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.GridControlReporte, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewReporte, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditEjercicio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEjercicio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemConsultar, Me.BarButtonItemExportar})
        Me.RibbonControl.LargeImages = Me.GeneralSmallImageCollection
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl.Size = New System.Drawing.Size(770, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.ClientPanel.Size = New System.Drawing.Size(770, 418)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "Contact Search.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "ExcelIcon64.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones Generales"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemConsultar)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemExportar)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'BarButtonItemConsultar
        '
        Me.BarButtonItemConsultar.Caption = "Consultar"
        Me.BarButtonItemConsultar.Id = 9
        Me.BarButtonItemConsultar.ImageOptions.LargeImageIndex = 0
        Me.BarButtonItemConsultar.Name = "BarButtonItemConsultar"
        '
        'BarButtonItemExportar
        '
        Me.BarButtonItemExportar.Caption = "Exportar"
        Me.BarButtonItemExportar.Id = 10
        Me.BarButtonItemExportar.ImageOptions.LargeImageIndex = 1
        Me.BarButtonItemExportar.Name = "BarButtonItemExportar"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.GridControlReporte)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditBusiness)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditEjercicio)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditMes)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(770, 418)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'GridControlReporte
        '
        Me.GridControlReporte.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GridControlReporte.Location = New System.Drawing.Point(12, 60)
        Me.GridControlReporte.MainView = Me.GridViewReporte
        Me.GridControlReporte.MenuManager = Me.RibbonControl
        Me.GridControlReporte.Name = "GridControlReporte"
        Me.GridControlReporte.Size = New System.Drawing.Size(746, 335)
        Me.GridControlReporte.TabIndex = 8
        Me.GridControlReporte.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewReporte})
        '
        'GridViewReporte
        '
        Me.GridViewReporte.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn9, Me.GridColumn4, Me.GridColumn5, Me.GridColumn6, Me.GridColumn7, Me.GridColumn8, Me.GridColumn10})
        Me.GridViewReporte.GridControl = Me.GridControlReporte
        Me.GridViewReporte.Name = "GridViewReporte"
        Me.GridViewReporte.OptionsBehavior.Editable = False
        Me.GridViewReporte.OptionsBehavior.ReadOnly = True
        Me.GridViewReporte.OptionsView.ColumnAutoWidth = False
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Clave trabajador"
        Me.GridColumn1.FieldName = "CLAVE_TRABAJADOR"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Clave concepto"
        Me.GridColumn2.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Descripción"
        Me.GridColumn3.FieldName = "Descripcion"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 2
        '
        'GridColumn9
        '
        Me.GridColumn9.Caption = "Tipo"
        Me.GridColumn9.FieldName = "Tipo"
        Me.GridColumn9.Name = "GridColumn9"
        Me.GridColumn9.Visible = True
        Me.GridColumn9.VisibleIndex = 3
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "Importe pagado"
        Me.GridColumn4.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn4.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn4.FieldName = "ImportePagado"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 4
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "Exento"
        Me.GridColumn5.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn5.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn5.FieldName = "Exento"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 5
        '
        'GridColumn6
        '
        Me.GridColumn6.Caption = "Base gravada"
        Me.GridColumn6.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn6.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn6.FieldName = "BaseGravada"
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 6
        '
        'GridColumn7
        '
        Me.GridColumn7.Caption = "Comprobación"
        Me.GridColumn7.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn7.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn7.FieldName = "Comprobacion"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.Visible = True
        Me.GridColumn7.VisibleIndex = 7
        '
        'GridColumn8
        '
        Me.GridColumn8.Caption = "Verificación"
        Me.GridColumn8.FieldName = "verificacion"
        Me.GridColumn8.Name = "GridColumn8"
        '
        'GridColumn10
        '
        Me.GridColumn10.Caption = "clave_sat"
        Me.GridColumn10.FieldName = "clave_sat"
        Me.GridColumn10.Name = "GridColumn10"
        '
        'ComboBoxEditBusiness
        '
        Me.ComboBoxEditBusiness.Location = New System.Drawing.Point(327, 24)
        Me.ComboBoxEditBusiness.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ComboBoxEditBusiness.MenuManager = Me.RibbonControl
        Me.ComboBoxEditBusiness.Name = "ComboBoxEditBusiness"
        Me.ComboBoxEditBusiness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ComboBoxEditBusiness.Size = New System.Drawing.Size(419, 20)
        Me.ComboBoxEditBusiness.StyleController = Me.LayoutControl1
        Me.ComboBoxEditBusiness.TabIndex = 4
        '
        'ComboBoxEditEjercicio
        '
        Me.ComboBoxEditEjercicio.Location = New System.Drawing.Point(68, 24)
        Me.ComboBoxEditEjercicio.MenuManager = Me.RibbonControl
        Me.ComboBoxEditEjercicio.Name = "ComboBoxEditEjercicio"
        Me.ComboBoxEditEjercicio.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ComboBoxEditEjercicio.Size = New System.Drawing.Size(65, 20)
        Me.ComboBoxEditEjercicio.StyleController = Me.LayoutControl1
        Me.ComboBoxEditEjercicio.TabIndex = 9
        '
        'ComboBoxEditMes
        '
        Me.ComboBoxEditMes.Location = New System.Drawing.Point(181, 24)
        Me.ComboBoxEditMes.MenuManager = Me.RibbonControl
        Me.ComboBoxEditMes.Name = "ComboBoxEditMes"
        Me.ComboBoxEditMes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ComboBoxEditMes.Size = New System.Drawing.Size(98, 20)
        Me.ComboBoxEditMes.StyleController = Me.LayoutControl1
        Me.ComboBoxEditMes.TabIndex = 10
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.EmptySpaceItem1, Me.LayoutControlGroup2, Me.LayoutControlItem5})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(770, 418)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 387)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(750, 11)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ComboBoxEjercicio, Me.LayoutControlItem6, Me.LayoutControlItem1})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(750, 48)
        Me.LayoutControlGroup2.TextVisible = False
        '
        'ComboBoxEjercicio
        '
        Me.ComboBoxEjercicio.Control = Me.ComboBoxEditEjercicio
        Me.ComboBoxEjercicio.Location = New System.Drawing.Point(0, 0)
        Me.ComboBoxEjercicio.Name = "ComboBoxEjercicio"
        Me.ComboBoxEjercicio.Size = New System.Drawing.Size(113, 24)
        Me.ComboBoxEjercicio.Text = "Ejercicio"
        Me.ComboBoxEjercicio.TextSize = New System.Drawing.Size(41, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.ComboBoxEditMes
        Me.LayoutControlItem6.Location = New System.Drawing.Point(113, 0)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(146, 24)
        Me.LayoutControlItem6.Text = "Mes"
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(41, 13)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.ComboBoxEditBusiness
        Me.LayoutControlItem1.Location = New System.Drawing.Point(259, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(467, 24)
        Me.LayoutControlItem1.Text = "Empresa"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(41, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.GridControlReporte
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(750, 339)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'xINC310020
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(770, 579)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC310020.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC310020"
        Me.Text = "Conciliación"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.GridControlReporte, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewReporte, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditEjercicio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditMes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEjercicio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarButtonItemConsultar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents ComboBoxEditBusiness As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents GridControlReporte As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewReporte As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarButtonItemExportar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ComboBoxEditEjercicio As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditMes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEjercicio As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn10 As DevExpress.XtraGrid.Columns.GridColumn
End Class
End Namespace
