<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMain
    Inherits DevExpress.XtraEditors.XtraForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.BtnApplyAndClose = New DevExpress.XtraBars.BarButtonItem()
        Me.btnClose = New DevExpress.XtraBars.BarButtonItem()
        Me.chkHideNotAssignedColumns = New DevExpress.XtraBars.BarCheckItem()
        Me.btnSelectionAll = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSelectionNone = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSelectionSwap = New DevExpress.XtraBars.BarButtonItem()
        Me.BtnApply = New DevExpress.XtraBars.BarButtonItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarSelCount = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem3 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarAllRecords = New DevExpress.XtraBars.BarStaticItem()
        Me.RPStart = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.WorkerDataSource = New System.ComponentModel.BackgroundWorker()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.BtnApplyAndClose, Me.btnClose, Me.chkHideNotAssignedColumns, Me.btnSelectionAll, Me.btnSelectionNone, Me.btnSelectionSwap, Me.BtnApply, Me.BarStaticItem1, Me.BarSelCount, Me.BarStaticItem3, Me.BarAllRecords})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 13
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RPStart})
        Me.RibbonControl1.Size = New System.Drawing.Size(754, 150)
        Me.RibbonControl1.StatusBar = Me.RibbonStatusBar
        '
        'BtnApplyAndClose
        '
        Me.BtnApplyAndClose.Caption = "Übernehmen und Beenden"
        Me.BtnApplyAndClose.Id = 1
        Me.BtnApplyAndClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnApplyAndClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnApplyAndClose.Name = "BtnApplyAndClose"
        ToolTipItem1.Text = "Übernimmt die Daten in den GAEB-Konverter."
        SuperToolTip1.Items.Add(ToolTipItem1)
        Me.BtnApplyAndClose.SuperTip = SuperToolTip1
        '
        'btnClose
        '
        Me.btnClose.Caption = "Beenden"
        Me.btnClose.Id = 2
        Me.btnClose.ImageOptions.SvgImage = CType(resources.GetObject("btnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnClose.Name = "btnClose"
        ToolTipItem2.AllowHtmlText = DevExpress.Utils.DefaultBoolean.[True]
        ToolTipItem2.Text = "Beendet die Anwendung." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<backcolor><b>Die Daten werden <u>NICHT </u><color:Tomato>übernommen</color>.</b>" &
    "</backcolor>"
        SuperToolTip2.Items.Add(ToolTipItem2)
        Me.btnClose.SuperTip = SuperToolTip2
        '
        'chkHideNotAssignedColumns
        '
        Me.chkHideNotAssignedColumns.Caption = "Nur zugeordnete Spalten"
        Me.chkHideNotAssignedColumns.Id = 4
        Me.chkHideNotAssignedColumns.Name = "chkHideNotAssignedColumns"
        '
        'btnSelectionAll
        '
        Me.btnSelectionAll.Caption = "Alle"
        Me.btnSelectionAll.Id = 5
        Me.btnSelectionAll.Name = "btnSelectionAll"
        '
        'btnSelectionNone
        '
        Me.btnSelectionNone.Caption = "Keine"
        Me.btnSelectionNone.Id = 6
        Me.btnSelectionNone.Name = "btnSelectionNone"
        '
        'btnSelectionSwap
        '
        Me.btnSelectionSwap.Caption = "Umkehren"
        Me.btnSelectionSwap.Id = 7
        Me.btnSelectionSwap.Name = "btnSelectionSwap"
        '
        'BtnApply
        '
        Me.BtnApply.Caption = "Übernehmen"
        Me.BtnApply.Id = 8
        Me.BtnApply.ImageOptions.LargeImage = CType(resources.GetObject("BtnApply.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BtnApply.Name = "BtnApply"
        '
        'BarStaticItem1
        '
        Me.BarStaticItem1.Caption = "Ausgewählt:"
        Me.BarStaticItem1.Id = 9
        Me.BarStaticItem1.Name = "BarStaticItem1"
        '
        'BarSelCount
        '
        Me.BarSelCount.Caption = "0"
        Me.BarSelCount.Id = 10
        Me.BarSelCount.Name = "BarSelCount"
        '
        'BarStaticItem3
        '
        Me.BarStaticItem3.Caption = "von"
        Me.BarStaticItem3.Id = 11
        Me.BarStaticItem3.Name = "BarStaticItem3"
        '
        'BarAllRecords
        '
        Me.BarAllRecords.Caption = "-"
        Me.BarAllRecords.Id = 12
        Me.BarAllRecords.Name = "BarAllRecords"
        '
        'RPStart
        '
        Me.RPStart.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2, Me.RibbonPageGroup3})
        Me.RPStart.Name = "RPStart"
        Me.RPStart.Text = "Start"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BtnApply)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BtnApplyAndClose)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnClose)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Daten"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnSelectionAll)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnSelectionNone)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnSelectionSwap)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Markierung"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.chkHideNotAssignedColumns)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Optionen"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.ItemLinks.Add(Me.BarStaticItem1)
        Me.RibbonStatusBar.ItemLinks.Add(Me.BarSelCount)
        Me.RibbonStatusBar.ItemLinks.Add(Me.BarStaticItem3)
        Me.RibbonStatusBar.ItemLinks.Add(Me.BarAllRecords)
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 418)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl1
        Me.RibbonStatusBar.Size = New System.Drawing.Size(754, 27)
        '
        'Grid
        '
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(0, 150)
        Me.Grid.MainView = Me.GridView1
        Me.Grid.MenuManager = Me.RibbonControl1
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(754, 295)
        Me.Grid.TabIndex = 1
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.Grid
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'WorkerDataSource
        '
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 445)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.RibbonControl1)
        Me.IconOptions.Icon = CType(resources.GetObject("FrmMain.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.Text = "Daten Auswahl"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RPStart As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BtnApplyAndClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents chkHideNotAssignedColumns As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnSelectionAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents btnSelectionNone As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnSelectionSwap As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents WorkerDataSource As System.ComponentModel.BackgroundWorker
    Friend WithEvents BtnApply As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarSelCount As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem3 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarAllRecords As DevExpress.XtraBars.BarStaticItem

End Class
