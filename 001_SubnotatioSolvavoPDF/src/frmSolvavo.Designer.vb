<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolvavo
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SplashScreenManager1 As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, Nothing, True, True)
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSolvavo))
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.BarAndDockingController3 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.BarAndDockingController2 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.BarAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.PDFOrigenBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WinExplorerView2 = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView()
        Me.colOrden = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPathPdf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNombrePdf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNumeroPaginas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrimeraPagina = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSeleccionadoTodo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPaginaViisible = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.cmdNuevo = New DevExpress.XtraBars.BarButtonItem()
        Me.cmdBorrar = New DevExpress.XtraBars.BarButtonItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.cmdFundir = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar3 = New DevExpress.XtraBars.Bar()
        Me.lblStatus = New DevExpress.XtraBars.BarStaticItem()
        Me.lblVersion = New DevExpress.XtraBars.BarStaticItem()
        Me.lblPages = New DevExpress.XtraBars.BarStaticItem()
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemZoomTrackBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar()
        Me.cmdMarcarTodo = New DevExpress.XtraBars.BarButtonItem()
        Me.cmdDesmarcarTodo = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.ListapdfBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.ListaPagPdfBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WinExplorerView1 = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView()
        Me.colId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSeleccionado = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDescripcion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTexto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLargeImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSmallImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
        Me.btnBajar = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSubir = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl7 = New DevExpress.XtraEditors.PanelControl()
        Me.SplitterControl1 = New DevExpress.XtraEditors.SplitterControl()
        CType(Me.BarAndDockingController3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarAndDockingController2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PDFOrigenBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinExplorerView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemZoomTrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListapdfBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListaPagPdfBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinExplorerView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl3.SuspendLayout()
        CType(Me.PanelControl7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl7.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplashScreenManager1
        '
        SplashScreenManager1.ClosingDelay = 500
        '
        'BarAndDockingController3
        '
        Me.BarAndDockingController3.PropertiesBar.AllowLinkLighting = False
        Me.BarAndDockingController3.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.BarAndDockingController3.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'BarAndDockingController2
        '
        Me.BarAndDockingController2.PropertiesBar.AllowLinkLighting = False
        Me.BarAndDockingController2.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.BarAndDockingController2.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'BarAndDockingController1
        '
        Me.BarAndDockingController1.PropertiesBar.AllowLinkLighting = False
        Me.BarAndDockingController1.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.BarAndDockingController1.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.GridControl1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(2, 2)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(180, 551)
        Me.PanelControl1.TabIndex = 1
        '
        'GridControl1
        '
        Me.GridControl1.DataSource = Me.PDFOrigenBindingSource
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 2)
        Me.GridControl1.MainView = Me.WinExplorerView2
        Me.GridControl1.MenuManager = Me.BarManager1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(176, 547)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.WinExplorerView2})
        '
        'PDFOrigenBindingSource
        '
        Me.PDFOrigenBindingSource.DataSource = GetType(PDFOrigen)
        '
        'WinExplorerView2
        '
        Me.WinExplorerView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colOrden, Me.colPathPdf, Me.colNombrePdf, Me.colNumeroPaginas, Me.colPrimeraPagina, Me.colSeleccionadoTodo, Me.colPaginaViisible})
        Me.WinExplorerView2.ColumnSet.DescriptionColumn = Me.colPathPdf
        Me.WinExplorerView2.ColumnSet.ExtraLargeImageColumn = Me.colPrimeraPagina
        Me.WinExplorerView2.ColumnSet.GroupColumn = Me.colOrden
        Me.WinExplorerView2.ColumnSet.LargeImageColumn = Me.colPrimeraPagina
        Me.WinExplorerView2.ColumnSet.MediumImageColumn = Me.colPrimeraPagina
        Me.WinExplorerView2.ColumnSet.SmallImageColumn = Me.colPrimeraPagina
        Me.WinExplorerView2.ColumnSet.TextColumn = Me.colNombrePdf
        Me.WinExplorerView2.GridControl = Me.GridControl1
        Me.WinExplorerView2.GroupCount = 1
        Me.WinExplorerView2.Name = "WinExplorerView2"
        Me.WinExplorerView2.OptionsView.ShowViewCaption = True
        Me.WinExplorerView2.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.Large
        Me.WinExplorerView2.OptionsViewStyles.Large.ImageSize = New System.Drawing.Size(120, 200)
        Me.WinExplorerView2.OptionsViewStyles.Large.ShowDescription = DevExpress.Utils.DefaultBoolean.[True]
        Me.WinExplorerView2.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colOrden, DevExpress.Data.ColumnSortOrder.Ascending)})
        Me.WinExplorerView2.ViewCaption = "Documentos a procesar"
        Me.WinExplorerView2.ViewCaptionHeight = 32
        '
        'colOrden
        '
        Me.colOrden.FieldName = "Orden"
        Me.colOrden.Name = "colOrden"
        Me.colOrden.Visible = True
        Me.colOrden.VisibleIndex = 0
        '
        'colPathPdf
        '
        Me.colPathPdf.FieldName = "PathPdf"
        Me.colPathPdf.Name = "colPathPdf"
        Me.colPathPdf.Visible = True
        Me.colPathPdf.VisibleIndex = 1
        '
        'colNombrePdf
        '
        Me.colNombrePdf.FieldName = "NombrePdf"
        Me.colNombrePdf.Name = "colNombrePdf"
        Me.colNombrePdf.OptionsColumn.ReadOnly = True
        Me.colNombrePdf.Visible = True
        Me.colNombrePdf.VisibleIndex = 2
        '
        'colNumeroPaginas
        '
        Me.colNumeroPaginas.FieldName = "NumeroPaginas"
        Me.colNumeroPaginas.Name = "colNumeroPaginas"
        Me.colNumeroPaginas.OptionsColumn.ReadOnly = True
        Me.colNumeroPaginas.Visible = True
        Me.colNumeroPaginas.VisibleIndex = 3
        '
        'colPrimeraPagina
        '
        Me.colPrimeraPagina.FieldName = "PrimeraPagina"
        Me.colPrimeraPagina.Name = "colPrimeraPagina"
        Me.colPrimeraPagina.OptionsColumn.ReadOnly = True
        Me.colPrimeraPagina.Visible = True
        Me.colPrimeraPagina.VisibleIndex = 4
        '
        'colSeleccionadoTodo
        '
        Me.colSeleccionadoTodo.FieldName = "SeleccionadoTodo"
        Me.colSeleccionadoTodo.Name = "colSeleccionadoTodo"
        Me.colSeleccionadoTodo.OptionsColumn.ReadOnly = True
        Me.colSeleccionadoTodo.Visible = True
        Me.colSeleccionadoTodo.VisibleIndex = 5
        '
        'colPaginaViisible
        '
        Me.colPaginaViisible.FieldName = "PaginaViisible"
        Me.colPaginaViisible.Name = "colPaginaViisible"
        Me.colPaginaViisible.Visible = True
        Me.colPaginaViisible.VisibleIndex = 6
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1, Me.Bar3, Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.cmdNuevo, Me.cmdBorrar, Me.BarStaticItem1, Me.cmdFundir, Me.BarButtonItem2, Me.BarEditItem1, Me.cmdMarcarTodo, Me.cmdDesmarcarTodo, Me.lblStatus, Me.lblVersion, Me.lblPages})
        Me.BarManager1.MaxItemId = 37
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemZoomTrackBar1})
        Me.BarManager1.StatusBar = Me.Bar3
        '
        'Bar1
        '
        Me.Bar1.BarName = "Herramientas"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmdNuevo), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdBorrar), New DevExpress.XtraBars.LinkPersistInfo(Me.BarStaticItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdFundir)})
        Me.Bar1.Text = "Herramientas"
        '
        'cmdNuevo
        '
        Me.cmdNuevo.Caption = "BarButtonItem1"
        Me.cmdNuevo.Glyph = My.Resources.Resources.pdfAdd32
        Me.cmdNuevo.Id = 0
        Me.cmdNuevo.Name = "cmdNuevo"
        '
        'ToolTipTitleItem1
        '
        ToolTipTitleItem1.Text = "Añadir"
        '
        'ToolTipItem1
        '
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Permite seleccionar ficheros Pdf para añadir a la lista de origen."
        '
        'ToolTipTitleItem2
        '
        ToolTipTitleItem2.Appearance.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        ToolTipTitleItem2.Appearance.Options.UseImage = True
        ToolTipTitleItem2.Image = CType(resources.GetObject("ToolTipTitleItem2.Image"), System.Drawing.Image)
        ToolTipTitleItem2.LeftIndent = 6
        '
        'SuperToolTip1
        '
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.cmdNuevo.SuperTip = SuperToolTip1
        '
        'cmdBorrar
        '
        Me.cmdBorrar.Caption = "BarButtonItem2"
        Me.cmdBorrar.Enabled = False
        Me.cmdBorrar.Glyph = My.Resources.Resources.pdfDelete322
        Me.cmdBorrar.Id = 1
        Me.cmdBorrar.Name = "cmdBorrar"
        '
        'ToolTipTitleItem3
        '
        ToolTipTitleItem3.Text = "Quitar de la lista"
        '
        'ToolTipItem2
        '
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Permite quitar de la lista el Pdf seleccionado. El fichero no se borra del disco," &
    " solo se elimina de la lista."
        '
        'ToolTipTitleItem4
        '
        ToolTipTitleItem4.Appearance.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        ToolTipTitleItem4.Appearance.Options.UseImage = True
        ToolTipTitleItem4.Image = CType(resources.GetObject("ToolTipTitleItem4.Image"), System.Drawing.Image)
        ToolTipTitleItem4.LeftIndent = 6
        '
        'SuperToolTip2
        '
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.cmdBorrar.SuperTip = SuperToolTip2
        '
        'BarStaticItem1
        '
        Me.BarStaticItem1.Id = 2
        Me.BarStaticItem1.Name = "BarStaticItem1"
        Me.BarStaticItem1.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'cmdFundir
        '
        Me.cmdFundir.Caption = "BarButtonItem3"
        Me.cmdFundir.Enabled = False
        Me.cmdFundir.Glyph = My.Resources.Resources.pdfGear322
        Me.cmdFundir.Id = 3
        Me.cmdFundir.Name = "cmdFundir"
        '
        'ToolTipTitleItem5
        '
        ToolTipTitleItem5.Text = "Generar Pdf"
        '
        'ToolTipItem3
        '
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Se genera el Pdf resultante de fundir las páginas seleccionadas de los Pdf origen" &
    "."
        '
        'ToolTipTitleItem6
        '
        ToolTipTitleItem6.Appearance.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        ToolTipTitleItem6.Appearance.Options.UseImage = True
        ToolTipTitleItem6.Image = CType(resources.GetObject("ToolTipTitleItem6.Image"), System.Drawing.Image)
        ToolTipTitleItem6.LeftIndent = 6
        '
        'SuperToolTip3
        '
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.cmdFundir.SuperTip = SuperToolTip3
        '
        'Bar3
        '
        Me.Bar3.BarName = "Barra de estado"
        Me.Bar3.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.Bar3.DockCol = 0
        Me.Bar3.DockRow = 0
        Me.Bar3.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.lblStatus), New DevExpress.XtraBars.LinkPersistInfo(Me.lblVersion), New DevExpress.XtraBars.LinkPersistInfo(Me.lblPages)})
        Me.Bar3.OptionsBar.AllowQuickCustomization = False
        Me.Bar3.OptionsBar.DrawDragBorder = False
        Me.Bar3.OptionsBar.UseWholeRow = True
        Me.Bar3.Text = "Barra de estado"
        '
        'lblStatus
        '
        Me.lblStatus.Id = 34
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'lblVersion
        '
        Me.lblVersion.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.lblVersion.Id = 35
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'lblPages
        '
        Me.lblPages.Id = 36
        Me.lblPages.Name = "lblPages"
        Me.lblPages.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'Bar2
        '
        Me.Bar2.BarName = "Personalizada 4"
        Me.Bar2.DockCol = 1
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarEditItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdMarcarTodo), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdDesmarcarTodo)})
        Me.Bar2.Offset = 202
        Me.Bar2.Text = "Personalizada 4"
        '
        'BarEditItem1
        '
        Me.BarEditItem1.Caption = "BarEditItem1"
        Me.BarEditItem1.Edit = Me.RepositoryItemZoomTrackBar1
        Me.BarEditItem1.EditValue = CType(6, Short)
        Me.BarEditItem1.Id = 31
        Me.BarEditItem1.Name = "BarEditItem1"
        '
        'ToolTipTitleItem7
        '
        ToolTipTitleItem7.Text = "Cambio de vista"
        '
        'ToolTipItem4
        '
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Permite cambiar el tipo de vista seleccionado."
        '
        'SuperToolTip4
        '
        SuperToolTip4.Items.Add(ToolTipTitleItem7)
        SuperToolTip4.Items.Add(ToolTipItem4)
        Me.BarEditItem1.SuperTip = SuperToolTip4
        Me.BarEditItem1.Width = 253
        '
        'RepositoryItemZoomTrackBar1
        '
        Me.RepositoryItemZoomTrackBar1.Maximum = 7
        Me.RepositoryItemZoomTrackBar1.Middle = 5
        Me.RepositoryItemZoomTrackBar1.Name = "RepositoryItemZoomTrackBar1"
        Me.RepositoryItemZoomTrackBar1.ScrollThumbStyle = DevExpress.XtraEditors.Repository.ScrollThumbStyle.ArrowDownRight
        '
        'cmdMarcarTodo
        '
        Me.cmdMarcarTodo.Caption = "Marcar Todo"
        Me.cmdMarcarTodo.Enabled = False
        Me.cmdMarcarTodo.Glyph = My.Resources.Resources.checkAll32
        Me.cmdMarcarTodo.Id = 32
        Me.cmdMarcarTodo.LargeGlyph = CType(resources.GetObject("cmdMarcarTodo.LargeGlyph"), System.Drawing.Image)
        Me.cmdMarcarTodo.Name = "cmdMarcarTodo"
        Me.cmdMarcarTodo.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'ToolTipTitleItem8
        '
        ToolTipTitleItem8.Text = "Marcar Todo"
        '
        'ToolTipItem5
        '
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Marca como seleccionadas todas las páginas del Pdf activo."
        '
        'ToolTipTitleItem9
        '
        ToolTipTitleItem9.Appearance.Image = CType(resources.GetObject("resource.Image3"), System.Drawing.Image)
        ToolTipTitleItem9.Appearance.Options.UseImage = True
        ToolTipTitleItem9.Image = CType(resources.GetObject("ToolTipTitleItem9.Image"), System.Drawing.Image)
        ToolTipTitleItem9.LeftIndent = 6
        '
        'SuperToolTip5
        '
        SuperToolTip5.Items.Add(ToolTipTitleItem8)
        SuperToolTip5.Items.Add(ToolTipItem5)
        SuperToolTip5.Items.Add(ToolTipTitleItem9)
        Me.cmdMarcarTodo.SuperTip = SuperToolTip5
        '
        'cmdDesmarcarTodo
        '
        Me.cmdDesmarcarTodo.Caption = "Desmarcar Todo"
        Me.cmdDesmarcarTodo.Enabled = False
        Me.cmdDesmarcarTodo.Glyph = My.Resources.Resources.unCheckAll32
        Me.cmdDesmarcarTodo.Id = 33
        Me.cmdDesmarcarTodo.LargeGlyph = CType(resources.GetObject("cmdDesmarcarTodo.LargeGlyph"), System.Drawing.Image)
        Me.cmdDesmarcarTodo.Name = "cmdDesmarcarTodo"
        Me.cmdDesmarcarTodo.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'ToolTipTitleItem10
        '
        ToolTipTitleItem10.Text = "Desmarcar Todo"
        '
        'ToolTipItem6
        '
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Permite quitar la marca de seleccionada a todas las páginas del Pdf activo." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Recuerde que al generar el Pdf" &
    " final, las páginas no marcadas como seleccionadas no se incluyen."
        '
        'ToolTipTitleItem11
        '
        ToolTipTitleItem11.Appearance.Image = CType(resources.GetObject("resource.Image4"), System.Drawing.Image)
        ToolTipTitleItem11.Appearance.Options.UseImage = True
        ToolTipTitleItem11.Image = CType(resources.GetObject("ToolTipTitleItem11.Image"), System.Drawing.Image)
        ToolTipTitleItem11.LeftIndent = 6
        '
        'SuperToolTip6
        '
        SuperToolTip6.Items.Add(ToolTipTitleItem10)
        SuperToolTip6.Items.Add(ToolTipItem6)
        SuperToolTip6.Items.Add(ToolTipTitleItem11)
        Me.cmdDesmarcarTodo.SuperTip = SuperToolTip6
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(980, 47)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 602)
        Me.barDockControlBottom.Size = New System.Drawing.Size(980, 25)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 47)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 555)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(980, 47)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 555)
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "BarButtonItem2"
        Me.BarButtonItem2.Id = 30
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.GridControl2)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl2.Location = New System.Drawing.Point(187, 2)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(740, 551)
        Me.PanelControl2.TabIndex = 2
        '
        'GridControl2
        '
        Me.GridControl2.DataSource = Me.ListaPagPdfBindingSource
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(2, 2)
        Me.GridControl2.MainView = Me.WinExplorerView1
        Me.GridControl2.MenuManager = Me.BarManager1
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(736, 547)
        Me.GridControl2.TabIndex = 0
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.WinExplorerView1})
        '
        'ListaPagPdfBindingSource
        '
        Me.ListaPagPdfBindingSource.AllowNew = False
        Me.ListaPagPdfBindingSource.DataSource = GetType(ListaPagPdf)
        '
        'WinExplorerView1
        '
        Me.WinExplorerView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colId, Me.colSeleccionado, Me.colDescripcion, Me.colTexto, Me.colLargeImage, Me.colSmallImage})
        Me.WinExplorerView1.ColumnSet.CheckBoxColumn = Me.colSeleccionado
        Me.WinExplorerView1.ColumnSet.DescriptionColumn = Me.colDescripcion
        Me.WinExplorerView1.ColumnSet.ExtraLargeImageColumn = Me.colLargeImage
        Me.WinExplorerView1.ColumnSet.GroupColumn = Me.colId
        Me.WinExplorerView1.ColumnSet.LargeImageColumn = Me.colLargeImage
        Me.WinExplorerView1.ColumnSet.MediumImageColumn = Me.colLargeImage
        Me.WinExplorerView1.ColumnSet.SmallImageColumn = Me.colLargeImage
        Me.WinExplorerView1.ColumnSet.TextColumn = Me.colTexto
        Me.WinExplorerView1.GridControl = Me.GridControl2
        Me.WinExplorerView1.GroupCount = 1
        Me.WinExplorerView1.Name = "WinExplorerView1"
        Me.WinExplorerView1.OptionsBehavior.Editable = False
        Me.WinExplorerView1.OptionsSelection.ItemSelectionMode = DevExpress.XtraGrid.Views.WinExplorer.IconItemSelectionMode.Click
        Me.WinExplorerView1.OptionsSelection.MultiSelect = True
        Me.WinExplorerView1.OptionsView.ShowCheckBoxes = True
        Me.WinExplorerView1.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.Large
        Me.WinExplorerView1.OptionsViewStyles.ExtraLarge.ImageSize = New System.Drawing.Size(500, 800)
        Me.WinExplorerView1.OptionsViewStyles.ExtraLarge.ShowDescription = DevExpress.Utils.DefaultBoolean.[True]
        Me.WinExplorerView1.OptionsViewStyles.Large.ImageSize = New System.Drawing.Size(250, 400)
        Me.WinExplorerView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colId, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'colId
        '
        Me.colId.FieldName = "Id"
        Me.colId.Name = "colId"
        Me.colId.Visible = True
        Me.colId.VisibleIndex = 0
        '
        'colSeleccionado
        '
        Me.colSeleccionado.FieldName = "Seleccionado"
        Me.colSeleccionado.Name = "colSeleccionado"
        Me.colSeleccionado.Visible = True
        Me.colSeleccionado.VisibleIndex = 0
        '
        'colDescripcion
        '
        Me.colDescripcion.FieldName = "Descripcion"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.Visible = True
        Me.colDescripcion.VisibleIndex = 0
        '
        'colTexto
        '
        Me.colTexto.FieldName = "Texto"
        Me.colTexto.Name = "colTexto"
        Me.colTexto.Visible = True
        Me.colTexto.VisibleIndex = 0
        '
        'colLargeImage
        '
        Me.colLargeImage.FieldName = "LargeImage"
        Me.colLargeImage.Name = "colLargeImage"
        Me.colLargeImage.Visible = True
        Me.colLargeImage.VisibleIndex = 0
        '
        'colSmallImage
        '
        Me.colSmallImage.FieldName = "SmallImage"
        Me.colSmallImage.Name = "colSmallImage"
        Me.colSmallImage.Visible = True
        Me.colSmallImage.VisibleIndex = 0
        '
        'PanelControl3
        '
        Me.PanelControl3.Controls.Add(Me.btnBajar)
        Me.PanelControl3.Controls.Add(Me.btnSubir)
        Me.PanelControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl3.Location = New System.Drawing.Point(0, 47)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(51, 555)
        Me.PanelControl3.TabIndex = 3
        '
        'btnBajar
        '
        Me.btnBajar.Enabled = False
        Me.btnBajar.Image = CType(resources.GetObject("btnBajar.Image"), System.Drawing.Image)
        Me.btnBajar.Location = New System.Drawing.Point(5, 271)
        Me.btnBajar.Name = "btnBajar"
        Me.btnBajar.Size = New System.Drawing.Size(39, 43)
        '
        'ToolTipTitleItem12
        '
        ToolTipTitleItem12.Text = "Bajar"
        '
        'ToolTipItem7
        '
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Permite bajar una posición en la lista de Pdf origen."
        '
        'SuperToolTip7
        '
        SuperToolTip7.Items.Add(ToolTipTitleItem12)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.btnBajar.SuperTip = SuperToolTip7
        Me.btnBajar.TabIndex = 3
        Me.btnBajar.Text = "SimpleButton2"
        '
        'btnSubir
        '
        Me.btnSubir.Enabled = False
        Me.btnSubir.Image = CType(resources.GetObject("btnSubir.Image"), System.Drawing.Image)
        Me.btnSubir.Location = New System.Drawing.Point(7, 222)
        Me.btnSubir.Name = "btnSubir"
        Me.btnSubir.Size = New System.Drawing.Size(39, 43)
        '
        'ToolTipTitleItem13
        '
        ToolTipTitleItem13.Text = "Subir"
        '
        'ToolTipItem8
        '
        ToolTipItem8.LeftIndent = 6
        ToolTipItem8.Text = "Permite subir una pasición en la lista de Pdf de origen."
        '
        'SuperToolTip8
        '
        SuperToolTip8.Items.Add(ToolTipTitleItem13)
        SuperToolTip8.Items.Add(ToolTipItem8)
        Me.btnSubir.SuperTip = SuperToolTip8
        Me.btnSubir.TabIndex = 2
        Me.btnSubir.Text = "SimpleButton1"
        '
        'PanelControl7
        '
        Me.PanelControl7.Controls.Add(Me.PanelControl2)
        Me.PanelControl7.Controls.Add(Me.SplitterControl1)
        Me.PanelControl7.Controls.Add(Me.PanelControl1)
        Me.PanelControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl7.Location = New System.Drawing.Point(51, 47)
        Me.PanelControl7.Name = "PanelControl7"
        Me.PanelControl7.Size = New System.Drawing.Size(929, 555)
        Me.PanelControl7.TabIndex = 11
        '
        'SplitterControl1
        '
        Me.SplitterControl1.Location = New System.Drawing.Point(182, 2)
        Me.SplitterControl1.Name = "SplitterControl1"
        Me.SplitterControl1.Size = New System.Drawing.Size(5, 551)
        Me.SplitterControl1.TabIndex = 3
        Me.SplitterControl1.TabStop = False
        '
        'frmSolvavo
        '
        Me.ClientSize = New System.Drawing.Size(980, 627)
        Me.Controls.Add(Me.PanelControl7)
        Me.Controls.Add(Me.PanelControl3)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSolvavo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Subnotatio Solvavo PDF"
        CType(Me.BarAndDockingController3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarAndDockingController2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PDFOrigenBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinExplorerView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemZoomTrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListapdfBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListaPagPdfBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinExplorerView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl3.ResumeLayout(False)
        CType(Me.PanelControl7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl7.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnBajar As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSubir As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents cmdNuevo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmdBorrar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents cmdFundir As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar3 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents ListapdfBindingSource As BindingSource
    Friend WithEvents BarAndDockingController1 As DevExpress.XtraBars.BarAndDockingController
    Friend WithEvents BarAndDockingController2 As DevExpress.XtraBars.BarAndDockingController
    Friend WithEvents BarAndDockingController3 As DevExpress.XtraBars.BarAndDockingController
    Friend WithEvents PanelControl7 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SplitterControl1 As DevExpress.XtraEditors.SplitterControl
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents ListaPagPdfBindingSource As BindingSource
    Friend WithEvents WinExplorerView1 As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents colId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSeleccionado As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDescripcion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTexto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLargeImage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSmallImage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemZoomTrackBar1 As DevExpress.XtraEditors.Repository.RepositoryItemZoomTrackBar
    Friend WithEvents cmdMarcarTodo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmdDesmarcarTodo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents PDFOrigenBindingSource As BindingSource
    Friend WithEvents WinExplorerView2 As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents colOrden As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPathPdf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNombrePdf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNumeroPaginas As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimeraPagina As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSeleccionadoTodo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPaginaViisible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents lblStatus As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents lblVersion As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents lblPages As DevExpress.XtraBars.BarStaticItem
End Class
