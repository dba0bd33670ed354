Imports LORVAVEX.ESPIRIT.REPNOM
Namespace Global.LORVAVEX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR730011
    Inherits CONSOFT.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR730011))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.btnGenerar = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAceptar = New DevExpress.XtraBars.BarButtonItem()
        Me.btnExportar = New DevExpress.XtraBars.BarButtonItem()
        Me.lblGrupo = New DevExpress.XtraEditors.LabelControl()
        Me.lblEmpresa = New DevExpress.XtraEditors.LabelControl()
        Me.lblTipoNomina = New DevExpress.XtraEditors.LabelControl()
        Me.lblPeriodo = New DevExpress.XtraEditors.LabelControl()
        Me.lblDetalle = New DevExpress.XtraEditors.LabelControl()
        Me.lblResume = New DevExpress.XtraEditors.LabelControl()
        Me.ChkListBoxPercepciones = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.GrpctrlManifiesto = New DevExpress.XtraEditors.GroupControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CheckEditSeleccionarSucursales = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkListBoxSucursales = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.ChkIncluirTotNceros = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkIncluirColumnNceros = New DevExpress.XtraEditors.CheckEdit()
        Me.CheckEditSeleccionarDeduccion = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkListBoxDeducciones = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.CheckEditSeleccionarPercepcion = New DevExpress.XtraEditors.CheckEdit()
        Me.LookUpEditPeriodo = New DevExpress.XtraEditors.LookUpEdit()
        Me.LookUpEditTipoNomina = New DevExpress.XtraEditors.LookUpEdit()
        Me.LookUpEditEmpresa = New DevExpress.XtraEditors.LookUpEdit()
        Me.LookUpEditGrupo = New DevExpress.XtraEditors.LookUpEdit()
        Me.GridEncabezado = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridResumen = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridDetalle = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SplashScreenManager2 = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(Global.LORVAVEX.CONSOFT.WinForms.WaitForm1), True, True)
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkListBoxPercepciones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GrpctrlManifiesto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpctrlManifiesto.SuspendLayout()
        CType(Me.CheckEditSeleccionarSucursales.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkListBoxSucursales, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkIncluirTotNceros.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkIncluirColumnNceros.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckEditSeleccionarDeduccion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkListBoxDeducciones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckEditSeleccionarPercepcion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LookUpEditPeriodo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LookUpEditTipoNomina.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LookUpEditEmpresa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LookUpEditGrupo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridEncabezado, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridResumen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.btnGenerar, Me.btnAceptar, Me.btnExportar})
        Me.RibbonControl.MaxItemId = 20
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(1073, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LabelControl2)
        Me.ClientPanel.Controls.Add(Me.GridEncabezado)
        Me.ClientPanel.Controls.Add(Me.lblResume)
        Me.ClientPanel.Controls.Add(Me.LabelControl1)
        Me.ClientPanel.Controls.Add(Me.lblDetalle)
        Me.ClientPanel.Controls.Add(Me.GridResumen)
        Me.ClientPanel.Controls.Add(Me.GridDetalle)
        Me.ClientPanel.Controls.Add(Me.GrpctrlManifiesto)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(1073, 410)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnGenerar)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnAceptar)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnExportar)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'btnGenerar
        '
        Me.btnGenerar.Caption = "Generar"
        Me.btnGenerar.Id = 16
        Me.btnGenerar.ImageOptions.LargeImage = CType(resources.GetObject("btnGenerar.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnGenerar.Name = "btnGenerar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Caption = "Aceptar"
        Me.btnAceptar.Enabled = False
        Me.btnAceptar.Id = 17
        Me.btnAceptar.ImageOptions.LargeImage = CType(resources.GetObject("btnAceptar.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnAceptar.Name = "btnAceptar"
        '
        'btnExportar
        '
        Me.btnExportar.Caption = "Exportar"
        Me.btnExportar.Enabled = False
        Me.btnExportar.Id = 18
        Me.btnExportar.ImageOptions.LargeImage = CType(resources.GetObject("btnExportar.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnExportar.Name = "btnExportar"
        '
        'lblGrupo
        '
        Me.lblGrupo.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGrupo.Appearance.Options.UseFont = True
        Me.lblGrupo.Location = New System.Drawing.Point(8, 35)
        Me.lblGrupo.Name = "lblGrupo"
        Me.lblGrupo.Size = New System.Drawing.Size(30, 14)
        Me.lblGrupo.TabIndex = 0
        Me.lblGrupo.Text = "Grupo"
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmpresa.Appearance.Options.UseFont = True
        Me.lblEmpresa.Location = New System.Drawing.Point(8, 61)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(42, 14)
        Me.lblEmpresa.TabIndex = 2
        Me.lblEmpresa.Text = "Empresa"
        '
        'lblTipoNomina
        '
        Me.lblTipoNomina.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoNomina.Appearance.Options.UseFont = True
        Me.lblTipoNomina.Location = New System.Drawing.Point(8, 89)
        Me.lblTipoNomina.Name = "lblTipoNomina"
        Me.lblTipoNomina.Size = New System.Drawing.Size(35, 14)
        Me.lblTipoNomina.TabIndex = 4
        Me.lblTipoNomina.Text = "Nomina"
        '
        'lblPeriodo
        '
        Me.lblPeriodo.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.Appearance.Options.UseFont = True
        Me.lblPeriodo.Location = New System.Drawing.Point(8, 115)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(36, 14)
        Me.lblPeriodo.TabIndex = 6
        Me.lblPeriodo.Text = "Periodo"
        '
        'lblDetalle
        '
        Me.lblDetalle.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetalle.Appearance.Options.UseFont = True
        Me.lblDetalle.Location = New System.Drawing.Point(404, 167)
        Me.lblDetalle.Name = "lblDetalle"
        Me.lblDetalle.Size = New System.Drawing.Size(32, 14)
        Me.lblDetalle.TabIndex = 13
        Me.lblDetalle.Text = "Detalle"
        '
        'lblResume
        '
        Me.lblResume.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResume.Appearance.Options.UseFont = True
        Me.lblResume.Location = New System.Drawing.Point(929, 167)
        Me.lblResume.Name = "lblResume"
        Me.lblResume.Size = New System.Drawing.Size(45, 14)
        Me.lblResume.TabIndex = 16
        Me.lblResume.Text = "Resumen"
        '
        'ChkListBoxPercepciones
        '
        Me.ChkListBoxPercepciones.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ChkListBoxPercepciones.Appearance.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ChkListBoxPercepciones.Appearance.Options.UseBackColor = True
        Me.ChkListBoxPercepciones.Appearance.Options.UseFont = True
        Me.ChkListBoxPercepciones.CheckOnClick = True
        Me.ChkListBoxPercepciones.Location = New System.Drawing.Point(644, 27)
        Me.ChkListBoxPercepciones.Name = "ChkListBoxPercepciones"
        Me.ChkListBoxPercepciones.Size = New System.Drawing.Size(206, 122)
        Me.ChkListBoxPercepciones.TabIndex = 18
        Me.ChkListBoxPercepciones.ToolTip = "Percepciones"
        '
        'GrpctrlManifiesto
        '
        Me.GrpctrlManifiesto.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.GrpctrlManifiesto.Appearance.Options.UseBackColor = True
        Me.GrpctrlManifiesto.AppearanceCaption.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Bold)
        Me.GrpctrlManifiesto.AppearanceCaption.Options.UseFont = True
        Me.GrpctrlManifiesto.AppearanceCaption.Options.UseTextOptions = True
        Me.GrpctrlManifiesto.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GrpctrlManifiesto.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.GrpctrlManifiesto.CaptionLocation = DevExpress.Utils.Locations.Top
        Me.GrpctrlManifiesto.Controls.Add(Me.Label1)
        Me.GrpctrlManifiesto.Controls.Add(Me.CheckEditSeleccionarSucursales)
        Me.GrpctrlManifiesto.Controls.Add(Me.ChkListBoxSucursales)
        Me.GrpctrlManifiesto.Controls.Add(Me.ChkIncluirTotNceros)
        Me.GrpctrlManifiesto.Controls.Add(Me.ChkIncluirColumnNceros)
        Me.GrpctrlManifiesto.Controls.Add(Me.CheckEditSeleccionarDeduccion)
        Me.GrpctrlManifiesto.Controls.Add(Me.ChkListBoxDeducciones)
        Me.GrpctrlManifiesto.Controls.Add(Me.CheckEditSeleccionarPercepcion)
        Me.GrpctrlManifiesto.Controls.Add(Me.LookUpEditPeriodo)
        Me.GrpctrlManifiesto.Controls.Add(Me.LookUpEditTipoNomina)
        Me.GrpctrlManifiesto.Controls.Add(Me.LookUpEditEmpresa)
        Me.GrpctrlManifiesto.Controls.Add(Me.ChkListBoxPercepciones)
        Me.GrpctrlManifiesto.Controls.Add(Me.lblPeriodo)
        Me.GrpctrlManifiesto.Controls.Add(Me.lblTipoNomina)
        Me.GrpctrlManifiesto.Controls.Add(Me.lblEmpresa)
        Me.GrpctrlManifiesto.Controls.Add(Me.lblGrupo)
        Me.GrpctrlManifiesto.Controls.Add(Me.LookUpEditGrupo)
        Me.GrpctrlManifiesto.Location = New System.Drawing.Point(0, 0)
        Me.GrpctrlManifiesto.Name = "GrpctrlManifiesto"
        Me.GrpctrlManifiesto.Size = New System.Drawing.Size(1073, 153)
        Me.GrpctrlManifiesto.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(170, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "MANIFIESTO"
        '
        'CheckEditSeleccionarSucursales
        '
        Me.CheckEditSeleccionarSucursales.Location = New System.Drawing.Point(435, 6)
        Me.CheckEditSeleccionarSucursales.MenuManager = Me.RibbonControl
        Me.CheckEditSeleccionarSucursales.Name = "CheckEditSeleccionarSucursales"
        Me.CheckEditSeleccionarSucursales.Properties.Caption = "Todas las Sucursales"
        Me.CheckEditSeleccionarSucursales.Size = New System.Drawing.Size(148, 19)
        Me.CheckEditSeleccionarSucursales.TabIndex = 32
        '
        'ChkListBoxSucursales
        '
        Me.ChkListBoxSucursales.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ChkListBoxSucursales.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkListBoxSucursales.Appearance.Options.UseBackColor = True
        Me.ChkListBoxSucursales.Appearance.Options.UseFont = True
        Me.ChkListBoxSucursales.Location = New System.Drawing.Point(432, 27)
        Me.ChkListBoxSucursales.Name = "ChkListBoxSucursales"
        Me.ChkListBoxSucursales.Size = New System.Drawing.Size(206, 122)
        Me.ChkListBoxSucursales.TabIndex = 31
        '
        'ChkIncluirTotNceros
        '
        Me.ChkIncluirTotNceros.Location = New System.Drawing.Point(268, 114)
        Me.ChkIncluirTotNceros.MenuManager = Me.RibbonControl
        Me.ChkIncluirTotNceros.Name = "ChkIncluirTotNceros"
        Me.ChkIncluirTotNceros.Properties.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIncluirTotNceros.Properties.Appearance.Options.UseFont = True
        Me.ChkIncluirTotNceros.Properties.Caption = "Incluir Netos en Ceros"
        Me.ChkIncluirTotNceros.Size = New System.Drawing.Size(149, 19)
        Me.ChkIncluirTotNceros.TabIndex = 28
        '
        'ChkIncluirColumnNceros
        '
        Me.ChkIncluirColumnNceros.Location = New System.Drawing.Point(268, 96)
        Me.ChkIncluirColumnNceros.MenuManager = Me.RibbonControl
        Me.ChkIncluirColumnNceros.Name = "ChkIncluirColumnNceros"
        Me.ChkIncluirColumnNceros.Properties.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkIncluirColumnNceros.Properties.Appearance.Options.UseFont = True
        Me.ChkIncluirColumnNceros.Properties.Caption = "Incluir Columnas en Ceros"
        Me.ChkIncluirColumnNceros.Size = New System.Drawing.Size(149, 19)
        Me.ChkIncluirColumnNceros.TabIndex = 27
        '
        'CheckEditSeleccionarDeduccion
        '
        Me.CheckEditSeleccionarDeduccion.Location = New System.Drawing.Point(858, 7)
        Me.CheckEditSeleccionarDeduccion.MenuManager = Me.RibbonControl
        Me.CheckEditSeleccionarDeduccion.Name = "CheckEditSeleccionarDeduccion"
        Me.CheckEditSeleccionarDeduccion.Properties.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckEditSeleccionarDeduccion.Properties.Appearance.Options.UseFont = True
        Me.CheckEditSeleccionarDeduccion.Properties.Caption = "Todas las Deducciones"
        Me.CheckEditSeleccionarDeduccion.Size = New System.Drawing.Size(203, 19)
        Me.CheckEditSeleccionarDeduccion.TabIndex = 26
        Me.CheckEditSeleccionarDeduccion.ToolTip = "Deducciones"
        '
        'ChkListBoxDeducciones
        '
        Me.ChkListBoxDeducciones.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ChkListBoxDeducciones.Appearance.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ChkListBoxDeducciones.Appearance.Options.UseBackColor = True
        Me.ChkListBoxDeducciones.Appearance.Options.UseFont = True
        Me.ChkListBoxDeducciones.CheckOnClick = True
        Me.ChkListBoxDeducciones.Location = New System.Drawing.Point(855, 27)
        Me.ChkListBoxDeducciones.Name = "ChkListBoxDeducciones"
        Me.ChkListBoxDeducciones.Size = New System.Drawing.Size(207, 122)
        Me.ChkListBoxDeducciones.TabIndex = 25
        Me.ChkListBoxDeducciones.ToolTip = "Deducciones"
        '
        'CheckEditSeleccionarPercepcion
        '
        Me.CheckEditSeleccionarPercepcion.Location = New System.Drawing.Point(647, 7)
        Me.CheckEditSeleccionarPercepcion.MenuManager = Me.RibbonControl
        Me.CheckEditSeleccionarPercepcion.Name = "CheckEditSeleccionarPercepcion"
        Me.CheckEditSeleccionarPercepcion.Properties.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckEditSeleccionarPercepcion.Properties.Appearance.Options.UseFont = True
        Me.CheckEditSeleccionarPercepcion.Properties.Caption = "Todas las Percepciones"
        Me.CheckEditSeleccionarPercepcion.Size = New System.Drawing.Size(193, 19)
        Me.CheckEditSeleccionarPercepcion.TabIndex = 24
        Me.CheckEditSeleccionarPercepcion.ToolTip = "Percepciones"
        '
        'LookUpEditPeriodo
        '
        Me.LookUpEditPeriodo.Enabled = False
        Me.LookUpEditPeriodo.Location = New System.Drawing.Point(57, 112)
        Me.LookUpEditPeriodo.MenuManager = Me.RibbonControl
        Me.LookUpEditPeriodo.Name = "LookUpEditPeriodo"
        Me.LookUpEditPeriodo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LookUpEditPeriodo.Properties.NullText = "[Seleccionar Periodo]"
        Me.LookUpEditPeriodo.Size = New System.Drawing.Size(92, 20)
        Me.LookUpEditPeriodo.TabIndex = 22
        '
        'LookUpEditTipoNomina
        '
        Me.LookUpEditTipoNomina.Enabled = False
        Me.LookUpEditTipoNomina.Location = New System.Drawing.Point(57, 86)
        Me.LookUpEditTipoNomina.MenuManager = Me.RibbonControl
        Me.LookUpEditTipoNomina.Name = "LookUpEditTipoNomina"
        Me.LookUpEditTipoNomina.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LookUpEditTipoNomina.Properties.NullText = "[Seleccionar Nomina]"
        Me.LookUpEditTipoNomina.Size = New System.Drawing.Size(173, 20)
        Me.LookUpEditTipoNomina.TabIndex = 21
        '
        'LookUpEditEmpresa
        '
        Me.LookUpEditEmpresa.Enabled = False
        Me.LookUpEditEmpresa.Location = New System.Drawing.Point(57, 58)
        Me.LookUpEditEmpresa.MenuManager = Me.RibbonControl
        Me.LookUpEditEmpresa.Name = "LookUpEditEmpresa"
        Me.LookUpEditEmpresa.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LookUpEditEmpresa.Properties.NullText = "[Todos]"
        Me.LookUpEditEmpresa.Size = New System.Drawing.Size(369, 20)
        Me.LookUpEditEmpresa.TabIndex = 20
        '
        'LookUpEditGrupo
        '
        Me.LookUpEditGrupo.Enabled = False
        Me.LookUpEditGrupo.Location = New System.Drawing.Point(57, 32)
        Me.LookUpEditGrupo.MenuManager = Me.RibbonControl
        Me.LookUpEditGrupo.Name = "LookUpEditGrupo"
        Me.LookUpEditGrupo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LookUpEditGrupo.Properties.NullText = "[Seleccionar Grupo]"
        Me.LookUpEditGrupo.Size = New System.Drawing.Size(369, 20)
        Me.LookUpEditGrupo.TabIndex = 19
        '
        'GridEncabezado
        '
        Me.GridEncabezado.Location = New System.Drawing.Point(506, 163)
        Me.GridEncabezado.MainView = Me.GridView3
        Me.GridEncabezado.MenuManager = Me.RibbonControl
        Me.GridEncabezado.Name = "GridEncabezado"
        Me.GridEncabezado.Size = New System.Drawing.Size(78, 20)
        Me.GridEncabezado.TabIndex = 20
        Me.GridEncabezado.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        Me.GridEncabezado.Visible = False
        '
        'GridView3
        '
        Me.GridView3.GridControl = Me.GridEncabezado
        Me.GridView3.Name = "GridView3"
        Me.GridView3.OptionsView.ShowGroupPanel = False
        '
        'GridResumen
        '
        Me.GridResumen.Location = New System.Drawing.Point(847, 185)
        Me.GridResumen.MainView = Me.GridView2
        Me.GridResumen.MenuManager = Me.RibbonControl
        Me.GridResumen.Name = "GridResumen"
        Me.GridResumen.Size = New System.Drawing.Size(214, 222)
        Me.GridResumen.TabIndex = 17
        Me.GridResumen.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.GridControl = Me.GridResumen
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsBehavior.Editable = False
        Me.GridView2.OptionsBehavior.ReadOnly = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'GridDetalle
        '
        Me.GridDetalle.Location = New System.Drawing.Point(0, 185)
        Me.GridDetalle.MainView = Me.GridView1
        Me.GridDetalle.MenuManager = Me.RibbonControl
        Me.GridDetalle.Name = "GridDetalle"
        Me.GridDetalle.Size = New System.Drawing.Size(841, 222)
        Me.GridDetalle.TabIndex = 16
        Me.GridDetalle.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridDetalle
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowViewCaption = True
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(66, 167)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(6, 14)
        Me.LabelControl2.TabIndex = 19
        Me.LabelControl2.Text = "0"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(3, 167)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(49, 14)
        Me.LabelControl1.TabIndex = 18
        Me.LabelControl1.Text = "Registros:"
        '
        'NR730011
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1073, 571)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(2000, 572)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(880, 572)
        Me.Name = "NR730011"
        Me.Text = "NR730011"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        Me.ClientPanel.PerformLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkListBoxPercepciones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GrpctrlManifiesto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpctrlManifiesto.ResumeLayout(False)
        Me.GrpctrlManifiesto.PerformLayout()
        CType(Me.CheckEditSeleccionarSucursales.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkListBoxSucursales, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkIncluirTotNceros.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkIncluirColumnNceros.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckEditSeleccionarDeduccion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkListBoxDeducciones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckEditSeleccionarPercepcion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LookUpEditPeriodo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LookUpEditTipoNomina.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LookUpEditEmpresa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LookUpEditGrupo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridEncabezado, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridResumen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents btnGenerar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnAceptar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnExportar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblResume As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDetalle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridResumen As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridDetalle As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GrpctrlManifiesto As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ChkListBoxPercepciones As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents lblPeriodo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTipoNomina As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblEmpresa As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblGrupo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LookUpEditPeriodo As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LookUpEditTipoNomina As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LookUpEditEmpresa As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LookUpEditGrupo As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents GridEncabezado As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView3 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CheckEditSeleccionarPercepcion As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents CheckEditSeleccionarDeduccion As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkListBoxDeducciones As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents ChkIncluirTotNceros As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkIncluirColumnNceros As DevExpress.XtraEditors.CheckEdit
    Private WithEvents SplashScreenManager1 As DevExpress.XtraSplashScreen.SplashScreenManager
    Private WithEvents SplashScreenManager2 As DevExpress.XtraSplashScreen.SplashScreenManager
    Friend WithEvents CheckEditSeleccionarSucursales As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkListBoxSucursales As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
