Namespace InvertNomina.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xINC160010
    Inherits LORVAVEX.CONSOFT.WinForms.eBookGeneralRibbonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xINC160010))
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem11 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem12 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem13 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem14 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem15 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.RadioGroupType = New DevExpress.XtraEditors.RadioGroup()
        Me.TextEditJob = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditDateReset = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditDepartament = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditDateInit = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditSucursal = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditName = New DevExpress.XtraEditors.TextEdit()
        Me.TextEditCompani = New DevExpress.XtraEditors.TextEdit()
        Me.TextEdit1NumEmpleado = New DevExpress.XtraEditors.TextEdit()
        Me.ComboBoxEditType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditBusiness = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxEditYear = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ComboBoxMes = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem10 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem13 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.Mes = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControl2 = New DevExpress.XtraLayout.LayoutControl()
        Me.GridControlAcumData = New DevExpress.XtraGrid.GridControl()
        Me.GridViewAnual = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn8 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn33 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridViewMesual = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn9 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn10 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn11 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn12 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn13 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn14 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn15 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn16 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn17 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn18 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn19 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn20 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn21 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn22 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn23 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn34 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridViewBimestral = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn24 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn25 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn26 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn27 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn28 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn29 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn30 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn31 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn32 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn35 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridViewConciliacionM = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CLAVECONCEPTO = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Descripcion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ImportePagado = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Exento = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BaseGravada = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Comprobacion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Tipo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.clave_sat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn36 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridViewConciliacionA = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CLAVE_CONCEPTO = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Descripcio = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ANIO = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Tipo_c = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.clave_sat_A = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Anual = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Exento_A = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BaseGravada_A = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Comprobacion_A = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn37 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem12 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemLimpiar = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItemExcel = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.RadioGroupType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditJob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditDateReset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditDepartament.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditDateInit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditSucursal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEditCompani.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEdit1NumEmpleado.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEditYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxMes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl2.SuspendLayout()
        CType(Me.GridControlAcumData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewAnual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewMesual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewBimestral, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewConciliacionM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewConciliacionA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItemExcel, Me.BarButtonItemLimpiar, Me.BarButtonItem1})
        Me.RibbonControl.LargeImages = Me.GeneralSmallImageCollection
        Me.RibbonControl.MaxItemId = 12
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(778, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl2)
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(778, 421)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "ExcelIcon64.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "Documents New.png")
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.RadioGroupType)
        Me.LayoutControl1.Controls.Add(Me.TextEditJob)
        Me.LayoutControl1.Controls.Add(Me.TextEditDateReset)
        Me.LayoutControl1.Controls.Add(Me.TextEditDepartament)
        Me.LayoutControl1.Controls.Add(Me.TextEditDateInit)
        Me.LayoutControl1.Controls.Add(Me.TextEditSucursal)
        Me.LayoutControl1.Controls.Add(Me.TextEditName)
        Me.LayoutControl1.Controls.Add(Me.TextEditCompani)
        Me.LayoutControl1.Controls.Add(Me.TextEdit1NumEmpleado)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditType)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditBusiness)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxEditYear)
        Me.LayoutControl1.Controls.Add(Me.ComboBoxMes)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(778, 183)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'RadioGroupType
        '
        Me.RadioGroupType.Location = New System.Drawing.Point(12, 132)
        Me.RadioGroupType.MenuManager = Me.RibbonControl
        Me.RadioGroupType.Name = "RadioGroupType"
        Me.RadioGroupType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Anual"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Bimestral"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Mensual"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Conciliación mensual "), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Conciliación anual ")})
        Me.RadioGroupType.Size = New System.Drawing.Size(594, 25)
        Me.RadioGroupType.StyleController = Me.LayoutControl1
        ToolTipTitleItem7.Text = "INVERT NOMINA"
        ToolTipItem11.LeftIndent = 6
        ToolTipItem11.Text = "Tipo de reporte a presentar"
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem11)
        Me.RadioGroupType.SuperTip = SuperToolTip7
        Me.RadioGroupType.TabIndex = 15
        '
        'TextEditJob
        '
        Me.TextEditJob.Enabled = False
        Me.TextEditJob.Location = New System.Drawing.Point(527, 108)
        Me.TextEditJob.MenuManager = Me.RibbonControl
        Me.TextEditJob.Name = "TextEditJob"
        Me.TextEditJob.Size = New System.Drawing.Size(239, 20)
        Me.TextEditJob.StyleController = Me.LayoutControl1
        Me.TextEditJob.TabIndex = 14
        '
        'TextEditDateReset
        '
        Me.TextEditDateReset.Enabled = False
        Me.TextEditDateReset.Location = New System.Drawing.Point(84, 108)
        Me.TextEditDateReset.MenuManager = Me.RibbonControl
        Me.TextEditDateReset.Name = "TextEditDateReset"
        Me.TextEditDateReset.Size = New System.Drawing.Size(367, 20)
        Me.TextEditDateReset.StyleController = Me.LayoutControl1
        Me.TextEditDateReset.TabIndex = 13
        '
        'TextEditDepartament
        '
        Me.TextEditDepartament.Enabled = False
        Me.TextEditDepartament.Location = New System.Drawing.Point(462, 84)
        Me.TextEditDepartament.MenuManager = Me.RibbonControl
        Me.TextEditDepartament.Name = "TextEditDepartament"
        Me.TextEditDepartament.Size = New System.Drawing.Size(304, 20)
        Me.TextEditDepartament.StyleController = Me.LayoutControl1
        Me.TextEditDepartament.TabIndex = 12
        '
        'TextEditDateInit
        '
        Me.TextEditDateInit.Enabled = False
        Me.TextEditDateInit.Location = New System.Drawing.Point(84, 84)
        Me.TextEditDateInit.MenuManager = Me.RibbonControl
        Me.TextEditDateInit.Name = "TextEditDateInit"
        Me.TextEditDateInit.Size = New System.Drawing.Size(302, 20)
        Me.TextEditDateInit.StyleController = Me.LayoutControl1
        Me.TextEditDateInit.TabIndex = 11
        '
        'TextEditSucursal
        '
        Me.TextEditSucursal.Enabled = False
        Me.TextEditSucursal.Location = New System.Drawing.Point(462, 60)
        Me.TextEditSucursal.MenuManager = Me.RibbonControl
        Me.TextEditSucursal.Name = "TextEditSucursal"
        Me.TextEditSucursal.Size = New System.Drawing.Size(304, 20)
        Me.TextEditSucursal.StyleController = Me.LayoutControl1
        Me.TextEditSucursal.TabIndex = 10
        '
        'TextEditName
        '
        Me.TextEditName.Enabled = False
        Me.TextEditName.Location = New System.Drawing.Point(84, 60)
        Me.TextEditName.MenuManager = Me.RibbonControl
        Me.TextEditName.Name = "TextEditName"
        Me.TextEditName.Size = New System.Drawing.Size(302, 20)
        Me.TextEditName.StyleController = Me.LayoutControl1
        Me.TextEditName.TabIndex = 9
        '
        'TextEditCompani
        '
        Me.TextEditCompani.Enabled = False
        Me.TextEditCompani.Location = New System.Drawing.Point(268, 36)
        Me.TextEditCompani.MenuManager = Me.RibbonControl
        Me.TextEditCompani.Name = "TextEditCompani"
        Me.TextEditCompani.Size = New System.Drawing.Size(498, 20)
        Me.TextEditCompani.StyleController = Me.LayoutControl1
        Me.TextEditCompani.TabIndex = 8
        '
        'TextEdit1NumEmpleado
        '
        Me.TextEdit1NumEmpleado.Location = New System.Drawing.Point(84, 36)
        Me.TextEdit1NumEmpleado.MenuManager = Me.RibbonControl
        Me.TextEdit1NumEmpleado.Name = "TextEdit1NumEmpleado"
        Me.TextEdit1NumEmpleado.Size = New System.Drawing.Size(108, 20)
        Me.TextEdit1NumEmpleado.StyleController = Me.LayoutControl1
        ToolTipTitleItem8.Text = "INVERT NOMINA"
        ToolTipItem12.LeftIndent = 6
        ToolTipItem12.Text = "Numero de trabajador"
        SuperToolTip8.Items.Add(ToolTipTitleItem8)
        SuperToolTip8.Items.Add(ToolTipItem12)
        Me.TextEdit1NumEmpleado.SuperTip = SuperToolTip8
        Me.TextEdit1NumEmpleado.TabIndex = 7
        '
        'ComboBoxEditType
        '
        Me.ComboBoxEditType.Location = New System.Drawing.Point(652, 12)
        Me.ComboBoxEditType.MenuManager = Me.RibbonControl
        Me.ComboBoxEditType.Name = "ComboBoxEditType"
        Me.ComboBoxEditType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditType.Properties.Items.AddRange(New Object() {"INVERT", "NOMINA"})
        Me.ComboBoxEditType.Size = New System.Drawing.Size(114, 20)
        Me.ComboBoxEditType.StyleController = Me.LayoutControl1
        ToolTipTitleItem9.Text = "INVERT NOMINA"
        ToolTipItem13.LeftIndent = 6
        ToolTipItem13.Text = "Tipo de origen de información"
        SuperToolTip9.Items.Add(ToolTipTitleItem9)
        SuperToolTip9.Items.Add(ToolTipItem13)
        Me.ComboBoxEditType.SuperTip = SuperToolTip9
        Me.ComboBoxEditType.TabIndex = 6
        '
        'ComboBoxEditBusiness
        '
        Me.ComboBoxEditBusiness.Location = New System.Drawing.Point(268, 12)
        Me.ComboBoxEditBusiness.MenuManager = Me.RibbonControl
        Me.ComboBoxEditBusiness.Name = "ComboBoxEditBusiness"
        Me.ComboBoxEditBusiness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditBusiness.Size = New System.Drawing.Size(308, 20)
        Me.ComboBoxEditBusiness.StyleController = Me.LayoutControl1
        Me.ComboBoxEditBusiness.TabIndex = 5
        '
        'ComboBoxEditYear
        '
        Me.ComboBoxEditYear.Location = New System.Drawing.Point(84, 12)
        Me.ComboBoxEditYear.MenuManager = Me.RibbonControl
        Me.ComboBoxEditYear.Name = "ComboBoxEditYear"
        Me.ComboBoxEditYear.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxEditYear.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxEditYear.StyleController = Me.LayoutControl1
        ToolTipTitleItem10.Text = "INVERT NOMINA"
        ToolTipItem14.LeftIndent = 6
        ToolTipItem14.Text = "Año de proceso"
        SuperToolTip10.Items.Add(ToolTipTitleItem10)
        SuperToolTip10.Items.Add(ToolTipItem14)
        Me.ComboBoxEditYear.SuperTip = SuperToolTip10
        Me.ComboBoxEditYear.TabIndex = 4
        '
        'ComboBoxMes
        '
        Me.ComboBoxMes.Location = New System.Drawing.Point(682, 132)
        Me.ComboBoxMes.MenuManager = Me.RibbonControl
        Me.ComboBoxMes.Name = "ComboBoxMes"
        Me.ComboBoxMes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxMes.Size = New System.Drawing.Size(84, 20)
        Me.ComboBoxMes.StyleController = Me.LayoutControl1
        Me.ComboBoxMes.TabIndex = 16
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.EmptySpaceItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.LayoutControlItem8, Me.LayoutControlItem9, Me.LayoutControlItem10, Me.LayoutControlItem11, Me.LayoutControlItem13, Me.LayoutControlItem4, Me.Mes})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(778, 183)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.ComboBoxEditYear
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(184, 24)
        Me.LayoutControlItem1.Text = "Ejercicio"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(69, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 149)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(758, 14)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ComboBoxEditBusiness
        Me.LayoutControlItem2.Location = New System.Drawing.Point(184, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(384, 24)
        Me.LayoutControlItem2.Text = "Empresa"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ComboBoxEditType
        Me.LayoutControlItem3.Location = New System.Drawing.Point(568, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(190, 24)
        Me.LayoutControlItem3.Text = "Tipo Reporte"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.TextEditCompani
        Me.LayoutControlItem5.Location = New System.Drawing.Point(184, 24)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(574, 24)
        Me.LayoutControlItem5.Text = "Compañia"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.TextEditName
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(378, 24)
        Me.LayoutControlItem6.Text = "Nombre"
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.TextEditSucursal
        Me.LayoutControlItem7.Location = New System.Drawing.Point(378, 48)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(380, 24)
        Me.LayoutControlItem7.Text = "Sucursal"
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.TextEditDateInit
        Me.LayoutControlItem8.Location = New System.Drawing.Point(0, 72)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(378, 24)
        Me.LayoutControlItem8.Text = "F. Alta"
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.TextEditDepartament
        Me.LayoutControlItem9.Location = New System.Drawing.Point(378, 72)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.Size = New System.Drawing.Size(380, 24)
        Me.LayoutControlItem9.Text = "Departamento"
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem10
        '
        Me.LayoutControlItem10.Control = Me.TextEditDateReset
        Me.LayoutControlItem10.Location = New System.Drawing.Point(0, 96)
        Me.LayoutControlItem10.Name = "LayoutControlItem10"
        Me.LayoutControlItem10.Size = New System.Drawing.Size(443, 24)
        Me.LayoutControlItem10.Text = "F. Reingreso"
        Me.LayoutControlItem10.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.TextEditJob
        Me.LayoutControlItem11.Location = New System.Drawing.Point(443, 96)
        Me.LayoutControlItem11.Name = "LayoutControlItem11"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(315, 24)
        Me.LayoutControlItem11.Text = "Puesto"
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem13
        '
        Me.LayoutControlItem13.Control = Me.RadioGroupType
        Me.LayoutControlItem13.Location = New System.Drawing.Point(0, 120)
        Me.LayoutControlItem13.Name = "LayoutControlItem13"
        Me.LayoutControlItem13.Size = New System.Drawing.Size(598, 29)
        Me.LayoutControlItem13.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem13.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.TextEdit1NumEmpleado
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(184, 24)
        Me.LayoutControlItem4.Text = "Num. Trab"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(69, 13)
        '
        'Mes
        '
        Me.Mes.Control = Me.ComboBoxMes
        Me.Mes.Location = New System.Drawing.Point(598, 120)
        Me.Mes.Name = "Mes"
        Me.Mes.Size = New System.Drawing.Size(160, 29)
        Me.Mes.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControl2
        '
        Me.LayoutControl2.Controls.Add(Me.GridControlAcumData)
        Me.LayoutControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl2.Location = New System.Drawing.Point(0, 183)
        Me.LayoutControl2.Name = "LayoutControl2"
        Me.LayoutControl2.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl2.Root = Me.LayoutControlGroup2
        Me.LayoutControl2.Size = New System.Drawing.Size(778, 238)
        Me.LayoutControl2.TabIndex = 1
        Me.LayoutControl2.Text = "LayoutControl2"
        '
        'GridControlAcumData
        '
        Me.GridControlAcumData.Location = New System.Drawing.Point(12, 12)
        Me.GridControlAcumData.MainView = Me.GridViewAnual
        Me.GridControlAcumData.MenuManager = Me.RibbonControl
        Me.GridControlAcumData.Name = "GridControlAcumData"
        Me.GridControlAcumData.Size = New System.Drawing.Size(754, 214)
        Me.GridControlAcumData.TabIndex = 4
        Me.GridControlAcumData.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewAnual, Me.GridViewMesual, Me.GridViewBimestral, Me.GridViewConciliacionM, Me.GridViewConciliacionA})
        '
        'GridViewAnual
        '
        Me.GridViewAnual.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4, Me.GridColumn5, Me.GridColumn6, Me.GridColumn7, Me.GridColumn8, Me.GridColumn33})
        Me.GridViewAnual.GridControl = Me.GridControlAcumData
        Me.GridViewAnual.Name = "GridViewAnual"
        Me.GridViewAnual.OptionsBehavior.Editable = False
        Me.GridViewAnual.OptionsView.ShowAutoFilterRow = True
        Me.GridViewAnual.OptionsView.ShowFooter = True
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Clave Nomina"
        Me.GridColumn1.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Descripción Nomina"
        Me.GridColumn2.FieldName = "txt79"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Anual"
        Me.GridColumn3.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn3.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn3.FieldName = "Anual"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Anual", "{0:c2}")})
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 2
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "Finiquito"
        Me.GridColumn4.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn4.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn4.FieldName = "Finiquito"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Finiquito", "{0:c2}")})
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 3
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "PTU"
        Me.GridColumn5.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn5.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn5.FieldName = "Ptu"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Ptu", "{0:c2}")})
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 4
        '
        'GridColumn6
        '
        Me.GridColumn6.Caption = "Aguinaldo"
        Me.GridColumn6.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn6.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn6.FieldName = "Aguinaldo"
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Aguinaldo", "{0:c2}")})
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 5
        '
        'GridColumn7
        '
        Me.GridColumn7.Caption = "Fondo Ahorro"
        Me.GridColumn7.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn7.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn7.FieldName = "FondoAhorro"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FondoAhorro", "{0:c2}")})
        Me.GridColumn7.Visible = True
        Me.GridColumn7.VisibleIndex = 6
        '
        'GridColumn8
        '
        Me.GridColumn8.Caption = "Tipo Concepto"
        Me.GridColumn8.FieldName = "Tipo"
        Me.GridColumn8.Name = "GridColumn8"
        Me.GridColumn8.Visible = True
        Me.GridColumn8.VisibleIndex = 7
        '
        'GridColumn33
        '
        Me.GridColumn33.Caption = "Clave SAT"
        Me.GridColumn33.FieldName = "clave_sat"
        Me.GridColumn33.Name = "GridColumn33"
        Me.GridColumn33.Visible = True
        Me.GridColumn33.VisibleIndex = 8
        '
        'GridViewMesual
        '
        Me.GridViewMesual.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn9, Me.GridColumn10, Me.GridColumn11, Me.GridColumn12, Me.GridColumn13, Me.GridColumn14, Me.GridColumn15, Me.GridColumn16, Me.GridColumn17, Me.GridColumn18, Me.GridColumn19, Me.GridColumn20, Me.GridColumn21, Me.GridColumn22, Me.GridColumn23, Me.GridColumn34})
        Me.GridViewMesual.GridControl = Me.GridControlAcumData
        Me.GridViewMesual.Name = "GridViewMesual"
        Me.GridViewMesual.OptionsBehavior.Editable = False
        Me.GridViewMesual.OptionsView.ShowAutoFilterRow = True
        Me.GridViewMesual.OptionsView.ShowFooter = True
        '
        'GridColumn9
        '
        Me.GridColumn9.Caption = "Clave Nomina"
        Me.GridColumn9.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumn9.Name = "GridColumn9"
        Me.GridColumn9.Visible = True
        Me.GridColumn9.VisibleIndex = 0
        '
        'GridColumn10
        '
        Me.GridColumn10.Caption = "Descripcón Nomina"
        Me.GridColumn10.FieldName = "txt79"
        Me.GridColumn10.Name = "GridColumn10"
        Me.GridColumn10.Visible = True
        Me.GridColumn10.VisibleIndex = 1
        '
        'GridColumn11
        '
        Me.GridColumn11.Caption = "Enero"
        Me.GridColumn11.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn11.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn11.FieldName = "Enero"
        Me.GridColumn11.Name = "GridColumn11"
        Me.GridColumn11.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Enero", "{0:c2}")})
        Me.GridColumn11.Visible = True
        Me.GridColumn11.VisibleIndex = 2
        '
        'GridColumn12
        '
        Me.GridColumn12.Caption = "Febrero"
        Me.GridColumn12.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn12.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn12.FieldName = "Febrero"
        Me.GridColumn12.Name = "GridColumn12"
        Me.GridColumn12.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Febrero", "{0:c2}")})
        Me.GridColumn12.Visible = True
        Me.GridColumn12.VisibleIndex = 3
        '
        'GridColumn13
        '
        Me.GridColumn13.Caption = "Marzo"
        Me.GridColumn13.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn13.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn13.FieldName = "Marzo"
        Me.GridColumn13.Name = "GridColumn13"
        Me.GridColumn13.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Marzo", "{0:c2}")})
        Me.GridColumn13.Visible = True
        Me.GridColumn13.VisibleIndex = 4
        '
        'GridColumn14
        '
        Me.GridColumn14.Caption = "Abril"
        Me.GridColumn14.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn14.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn14.FieldName = "Abril"
        Me.GridColumn14.Name = "GridColumn14"
        Me.GridColumn14.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Abril", "{0:c2}")})
        Me.GridColumn14.Visible = True
        Me.GridColumn14.VisibleIndex = 5
        '
        'GridColumn15
        '
        Me.GridColumn15.Caption = "Mayo"
        Me.GridColumn15.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn15.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn15.FieldName = "Mayo"
        Me.GridColumn15.Name = "GridColumn15"
        Me.GridColumn15.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Mayo", "{0:c2}")})
        Me.GridColumn15.Visible = True
        Me.GridColumn15.VisibleIndex = 6
        '
        'GridColumn16
        '
        Me.GridColumn16.Caption = "Junio"
        Me.GridColumn16.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn16.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn16.FieldName = "Junio"
        Me.GridColumn16.Name = "GridColumn16"
        Me.GridColumn16.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Junio", "{0:c2}")})
        Me.GridColumn16.Visible = True
        Me.GridColumn16.VisibleIndex = 7
        '
        'GridColumn17
        '
        Me.GridColumn17.Caption = "Julio"
        Me.GridColumn17.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn17.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn17.FieldName = "Julio"
        Me.GridColumn17.Name = "GridColumn17"
        Me.GridColumn17.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Julio", "{0:c2}")})
        Me.GridColumn17.Visible = True
        Me.GridColumn17.VisibleIndex = 8
        '
        'GridColumn18
        '
        Me.GridColumn18.Caption = "Agosto"
        Me.GridColumn18.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn18.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn18.FieldName = "Agosto"
        Me.GridColumn18.Name = "GridColumn18"
        Me.GridColumn18.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Agosto", "{0:c2}")})
        Me.GridColumn18.Visible = True
        Me.GridColumn18.VisibleIndex = 9
        '
        'GridColumn19
        '
        Me.GridColumn19.Caption = "Septiembre"
        Me.GridColumn19.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn19.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn19.FieldName = "Septiembre"
        Me.GridColumn19.Name = "GridColumn19"
        Me.GridColumn19.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Septiembre", "{0:c2}")})
        Me.GridColumn19.Visible = True
        Me.GridColumn19.VisibleIndex = 10
        '
        'GridColumn20
        '
        Me.GridColumn20.Caption = "Octubre"
        Me.GridColumn20.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn20.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn20.FieldName = "Octubre"
        Me.GridColumn20.Name = "GridColumn20"
        Me.GridColumn20.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Octubre", "{0:c2}")})
        Me.GridColumn20.Visible = True
        Me.GridColumn20.VisibleIndex = 11
        '
        'GridColumn21
        '
        Me.GridColumn21.Caption = "Noviembre"
        Me.GridColumn21.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn21.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn21.FieldName = "Noviembre"
        Me.GridColumn21.Name = "GridColumn21"
        Me.GridColumn21.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Noviembre", "{0:c2}")})
        Me.GridColumn21.Visible = True
        Me.GridColumn21.VisibleIndex = 12
        '
        'GridColumn22
        '
        Me.GridColumn22.Caption = "Diciembre"
        Me.GridColumn22.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn22.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn22.FieldName = "Diciembre"
        Me.GridColumn22.Name = "GridColumn22"
        Me.GridColumn22.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Diciembre", "{0:c2}")})
        Me.GridColumn22.Visible = True
        Me.GridColumn22.VisibleIndex = 13
        '
        'GridColumn23
        '
        Me.GridColumn23.Caption = "Tipo Concepto"
        Me.GridColumn23.FieldName = "Tipo"
        Me.GridColumn23.Name = "GridColumn23"
        Me.GridColumn23.Visible = True
        Me.GridColumn23.VisibleIndex = 14
        '
        'GridColumn34
        '
        Me.GridColumn34.Caption = "Clave SAT"
        Me.GridColumn34.FieldName = "clave_sat"
        Me.GridColumn34.Name = "GridColumn34"
        Me.GridColumn34.Visible = True
        Me.GridColumn34.VisibleIndex = 15
        '
        'GridViewBimestral
        '
        Me.GridViewBimestral.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn24, Me.GridColumn25, Me.GridColumn26, Me.GridColumn27, Me.GridColumn28, Me.GridColumn29, Me.GridColumn30, Me.GridColumn31, Me.GridColumn32, Me.GridColumn35})
        Me.GridViewBimestral.GridControl = Me.GridControlAcumData
        Me.GridViewBimestral.Name = "GridViewBimestral"
        Me.GridViewBimestral.OptionsBehavior.Editable = False
        Me.GridViewBimestral.OptionsView.ShowAutoFilterRow = True
        Me.GridViewBimestral.OptionsView.ShowFooter = True
        '
        'GridColumn24
        '
        Me.GridColumn24.Caption = "Clave Nomina"
        Me.GridColumn24.FieldName = "CLAVE_CONCEPTO"
        Me.GridColumn24.Name = "GridColumn24"
        Me.GridColumn24.Visible = True
        Me.GridColumn24.VisibleIndex = 0
        '
        'GridColumn25
        '
        Me.GridColumn25.Caption = "Descripción Nomina"
        Me.GridColumn25.FieldName = "txt79"
        Me.GridColumn25.Name = "GridColumn25"
        Me.GridColumn25.Visible = True
        Me.GridColumn25.VisibleIndex = 1
        '
        'GridColumn26
        '
        Me.GridColumn26.Caption = "Bimestre 1"
        Me.GridColumn26.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn26.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn26.FieldName = "Bimestre_1"
        Me.GridColumn26.Name = "GridColumn26"
        Me.GridColumn26.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_1", "{0:c2}")})
        Me.GridColumn26.Visible = True
        Me.GridColumn26.VisibleIndex = 2
        '
        'GridColumn27
        '
        Me.GridColumn27.Caption = "Bimestre 2"
        Me.GridColumn27.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn27.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn27.FieldName = "Bimestre_2"
        Me.GridColumn27.Name = "GridColumn27"
        Me.GridColumn27.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_2", "{0:c2}")})
        Me.GridColumn27.Visible = True
        Me.GridColumn27.VisibleIndex = 3
        '
        'GridColumn28
        '
        Me.GridColumn28.Caption = "Bimestre 3"
        Me.GridColumn28.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn28.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn28.FieldName = "Bimestre_3"
        Me.GridColumn28.Name = "GridColumn28"
        Me.GridColumn28.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_3", "{0:c2}")})
        Me.GridColumn28.Visible = True
        Me.GridColumn28.VisibleIndex = 4
        '
        'GridColumn29
        '
        Me.GridColumn29.Caption = "Bimestre 4"
        Me.GridColumn29.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn29.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn29.FieldName = "Bimestre_4"
        Me.GridColumn29.Name = "GridColumn29"
        Me.GridColumn29.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_4", "{0:c2}")})
        Me.GridColumn29.Visible = True
        Me.GridColumn29.VisibleIndex = 5
        '
        'GridColumn30
        '
        Me.GridColumn30.Caption = "Bimestre 5"
        Me.GridColumn30.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn30.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn30.FieldName = "Bimestre_5"
        Me.GridColumn30.Name = "GridColumn30"
        Me.GridColumn30.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_5", "{0:c2}")})
        Me.GridColumn30.Visible = True
        Me.GridColumn30.VisibleIndex = 6
        '
        'GridColumn31
        '
        Me.GridColumn31.Caption = "Bimestre 6"
        Me.GridColumn31.DisplayFormat.FormatString = "{0:c2}"
        Me.GridColumn31.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn31.FieldName = "Bimestre_6"
        Me.GridColumn31.Name = "GridColumn31"
        Me.GridColumn31.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Bimestre_6", "{0:c2}")})
        Me.GridColumn31.Visible = True
        Me.GridColumn31.VisibleIndex = 7
        '
        'GridColumn32
        '
        Me.GridColumn32.Caption = "Tipo Concepto"
        Me.GridColumn32.FieldName = "Tipo"
        Me.GridColumn32.Name = "GridColumn32"
        Me.GridColumn32.Visible = True
        Me.GridColumn32.VisibleIndex = 8
        '
        'GridColumn35
        '
        Me.GridColumn35.Caption = "Clave SAT"
        Me.GridColumn35.FieldName = "clave_sat"
        Me.GridColumn35.Name = "GridColumn35"
        Me.GridColumn35.Visible = True
        Me.GridColumn35.VisibleIndex = 9
        '
        'GridViewConciliacionM
        '
        Me.GridViewConciliacionM.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.CLAVECONCEPTO, Me.Descripcion, Me.ImportePagado, Me.Exento, Me.BaseGravada, Me.Comprobacion, Me.Tipo, Me.clave_sat, Me.GridColumn36})
        Me.GridViewConciliacionM.GridControl = Me.GridControlAcumData
        Me.GridViewConciliacionM.Name = "GridViewConciliacionM"
        Me.GridViewConciliacionM.OptionsView.ShowFooter = True
        '
        'CLAVECONCEPTO
        '
        Me.CLAVECONCEPTO.Caption = "Clave Concepto"
        Me.CLAVECONCEPTO.FieldName = "CLAVE_CONCEPTO"
        Me.CLAVECONCEPTO.Name = "CLAVECONCEPTO"
        Me.CLAVECONCEPTO.Visible = True
        Me.CLAVECONCEPTO.VisibleIndex = 0
        '
        'Descripcion
        '
        Me.Descripcion.Caption = "Descripción"
        Me.Descripcion.FieldName = "Descripcion"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.Visible = True
        Me.Descripcion.VisibleIndex = 1
        '
        'ImportePagado
        '
        Me.ImportePagado.Caption = "Importe Pagado"
        Me.ImportePagado.DisplayFormat.FormatString = "{0:c2}"
        Me.ImportePagado.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ImportePagado.FieldName = "ImportePagado"
        Me.ImportePagado.Name = "ImportePagado"
        Me.ImportePagado.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ImportePagado", "{0:c2}")})
        Me.ImportePagado.Visible = True
        Me.ImportePagado.VisibleIndex = 2
        '
        'Exento
        '
        Me.Exento.Caption = "Exento"
        Me.Exento.DisplayFormat.FormatString = "{0:c2}"
        Me.Exento.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.Exento.FieldName = "Exento"
        Me.Exento.Name = "Exento"
        Me.Exento.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Exento", "{0:c2}")})
        Me.Exento.Visible = True
        Me.Exento.VisibleIndex = 3
        '
        'BaseGravada
        '
        Me.BaseGravada.Caption = "Base Gravada"
        Me.BaseGravada.DisplayFormat.FormatString = "{0:c2}"
        Me.BaseGravada.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.BaseGravada.FieldName = "BaseGravada"
        Me.BaseGravada.Name = "BaseGravada"
        Me.BaseGravada.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "BaseGravada", "{0:c2}")})
        Me.BaseGravada.Visible = True
        Me.BaseGravada.VisibleIndex = 4
        '
        'Comprobacion
        '
        Me.Comprobacion.Caption = "Comprobación"
        Me.Comprobacion.DisplayFormat.FormatString = "{0:c2}"
        Me.Comprobacion.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.Comprobacion.FieldName = "Comprobacion"
        Me.Comprobacion.Name = "Comprobacion"
        Me.Comprobacion.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Comprobacion", "{0:c2}")})
        Me.Comprobacion.Visible = True
        Me.Comprobacion.VisibleIndex = 5
        '
        'Tipo
        '
        Me.Tipo.Caption = "Tipo"
        Me.Tipo.FieldName = "Tipo"
        Me.Tipo.Name = "Tipo"
        '
        'clave_sat
        '
        Me.clave_sat.Caption = "clave_sat"
        Me.clave_sat.FieldName = "clave_sat"
        Me.clave_sat.Name = "clave_sat"
        '
        'GridColumn36
        '
        Me.GridColumn36.Caption = "Verificación"
        Me.GridColumn36.FieldName = "verificacion"
        Me.GridColumn36.GroupFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn36.Name = "GridColumn36"
        '
        'GridViewConciliacionA
        '
        Me.GridViewConciliacionA.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.CLAVE_CONCEPTO, Me.Descripcio, Me.ANIO, Me.Tipo_c, Me.clave_sat_A, Me.Anual, Me.Exento_A, Me.BaseGravada_A, Me.Comprobacion_A, Me.GridColumn37})
        Me.GridViewConciliacionA.GridControl = Me.GridControlAcumData
        Me.GridViewConciliacionA.Name = "GridViewConciliacionA"
        Me.GridViewConciliacionA.OptionsView.ShowFooter = True
        '
        'CLAVE_CONCEPTO
        '
        Me.CLAVE_CONCEPTO.Caption = "Clave Concepto"
        Me.CLAVE_CONCEPTO.FieldName = "CLAVE_CONCEPTO"
        Me.CLAVE_CONCEPTO.Name = "CLAVE_CONCEPTO"
        Me.CLAVE_CONCEPTO.Visible = True
        Me.CLAVE_CONCEPTO.VisibleIndex = 0
        '
        'Descripcio
        '
        Me.Descripcio.Caption = "Descripción"
        Me.Descripcio.FieldName = "Descripcion"
        Me.Descripcio.Name = "Descripcio"
        Me.Descripcio.Visible = True
        Me.Descripcio.VisibleIndex = 1
        '
        'ANIO
        '
        Me.ANIO.Caption = "Ejercicio"
        Me.ANIO.FieldName = "ANIO"
        Me.ANIO.Name = "ANIO"
        Me.ANIO.Visible = True
        Me.ANIO.VisibleIndex = 2
        '
        'Tipo_c
        '
        Me.Tipo_c.Caption = "Tipo"
        Me.Tipo_c.FieldName = "Tipo"
        Me.Tipo_c.Name = "Tipo_c"
        '
        'clave_sat_A
        '
        Me.clave_sat_A.Caption = "Clave SAT"
        Me.clave_sat_A.FieldName = "clave_sat"
        Me.clave_sat_A.Name = "clave_sat_A"
        '
        'Anual
        '
        Me.Anual.Caption = "Anual"
        Me.Anual.DisplayFormat.FormatString = "{0:c2}"
        Me.Anual.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.Anual.FieldName = "Anual"
        Me.Anual.Name = "Anual"
        Me.Anual.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Anual", "{0:c2}")})
        Me.Anual.Visible = True
        Me.Anual.VisibleIndex = 3
        '
        'Exento_A
        '
        Me.Exento_A.Caption = "Exento"
        Me.Exento_A.DisplayFormat.FormatString = "{0:c2}"
        Me.Exento_A.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.Exento_A.FieldName = "Exento"
        Me.Exento_A.Name = "Exento_A"
        Me.Exento_A.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Exento", "{0:c2}")})
        Me.Exento_A.Visible = True
        Me.Exento_A.VisibleIndex = 4
        '
        'BaseGravada_A
        '
        Me.BaseGravada_A.Caption = "Base Gravada"
        Me.BaseGravada_A.DisplayFormat.FormatString = "{0:c2}"
        Me.BaseGravada_A.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.BaseGravada_A.FieldName = "BaseGravada"
        Me.BaseGravada_A.Name = "BaseGravada_A"
        Me.BaseGravada_A.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "BaseGravada", "{0:c2}")})
        Me.BaseGravada_A.Visible = True
        Me.BaseGravada_A.VisibleIndex = 5
        '
        'Comprobacion_A
        '
        Me.Comprobacion_A.Caption = "Comprobación"
        Me.Comprobacion_A.DisplayFormat.FormatString = "{0:c2}"
        Me.Comprobacion_A.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.Comprobacion_A.FieldName = "Comprobacion"
        Me.Comprobacion_A.Name = "Comprobacion_A"
        Me.Comprobacion_A.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Comprobacion", "{0:c2}")})
        Me.Comprobacion_A.Visible = True
        Me.Comprobacion_A.VisibleIndex = 6
        '
        'GridColumn37
        '
        Me.GridColumn37.Caption = "Verificación"
        Me.GridColumn37.FieldName = "verificacion"
        Me.GridColumn37.Name = "GridColumn37"
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem12})
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(778, 238)
        Me.LayoutControlGroup2.TextVisible = False
        '
        'LayoutControlItem12
        '
        Me.LayoutControlItem12.Control = Me.GridControlAcumData
        Me.LayoutControlItem12.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem12.Name = "LayoutControlItem12"
        Me.LayoutControlItem12.Size = New System.Drawing.Size(758, 218)
        Me.LayoutControlItem12.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem12.TextVisible = False
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Principal"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItemLimpiar)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem1)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones Generales"
        '
        'BarButtonItemLimpiar
        '
        Me.BarButtonItemLimpiar.Caption = "Limpiar"
        Me.BarButtonItemLimpiar.Id = 10
        Me.BarButtonItemLimpiar.ImageOptions.LargeImageIndex = 1
        Me.BarButtonItemLimpiar.Name = "BarButtonItemLimpiar"
        ToolTipTitleItem11.Text = "INVERT NOMINA"
        ToolTipItem15.LeftIndent = 6
        ToolTipItem15.Text = "Limpia datos del empleado"
        SuperToolTip11.Items.Add(ToolTipTitleItem11)
        SuperToolTip11.Items.Add(ToolTipItem15)
        Me.BarButtonItemLimpiar.SuperTip = SuperToolTip11
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Buscar"
        Me.BarButtonItem1.Id = 11
        Me.BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItemExcel)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Opciones Datagridview"
        '
        'BarButtonItemExcel
        '
        Me.BarButtonItemExcel.Caption = "Exportar"
        Me.BarButtonItemExcel.Id = 9
        Me.BarButtonItemExcel.ImageOptions.LargeImageIndex = 0
        Me.BarButtonItemExcel.Name = "BarButtonItemExcel"
        '
        'xINC160010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 582)
        Me.IconOptions.Icon = CType(resources.GetObject("xINC160010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xINC160010"
        Me.Text = "Acumulados Nómina"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.RadioGroupType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditJob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditDateReset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditDepartament.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditDateInit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditSucursal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEditCompani.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEdit1NumEmpleado.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditBusiness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEditYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxMes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl2.ResumeLayout(False)
        CType(Me.GridControlAcumData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewAnual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewMesual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewBimestral, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewConciliacionM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewConciliacionA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents BarButtonItemExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl2 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControlAcumData As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewAnual As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem12 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents TextEditJob As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditDateReset As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditDepartament As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditDateInit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditSucursal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEditCompani As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEdit1NumEmpleado As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComboBoxEditType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditBusiness As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ComboBoxEditYear As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem9 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem10 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem11 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarButtonItemLimpiar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RadioGroupType As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LayoutControlItem13 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridViewMesual As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn10 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn11 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn12 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn13 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn14 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn15 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn16 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn17 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn18 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn19 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn20 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn21 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn22 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn23 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridViewBimestral As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn24 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn25 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn26 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn27 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn28 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn29 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn30 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn31 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn32 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents GridColumn33 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn34 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn35 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ComboBoxMes As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridViewConciliacionM As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CLAVECONCEPTO As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Descripcion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ImportePagado As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Exento As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BaseGravada As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Comprobacion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Tipo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents clave_sat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridViewConciliacionA As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CLAVE_CONCEPTO As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Descripcio As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ANIO As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Tipo_c As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents clave_sat_A As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Anual As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Exento_A As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BaseGravada_A As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Comprobacion_A As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Mes As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GridColumn36 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn37 As DevExpress.XtraGrid.Columns.GridColumn
End Class
End Namespace
