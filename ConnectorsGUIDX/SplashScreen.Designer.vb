<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SplashScreen
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
        Me.LblVersion = New DevExpress.XtraEditors.LabelControl()
        Me.LblVersionCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblTemplateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblTemplate = New DevExpress.XtraEditors.LabelControl()
        Me.PBReadData = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        Me.LblReadData = New DevExpress.XtraEditors.LabelControl()
        Me.picReadData = New DevExpress.XtraEditors.PictureEdit()
        Me.LblReadDataCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblLoadLayout = New DevExpress.XtraEditors.LabelControl()
        Me.PicLoadLayout = New DevExpress.XtraEditors.PictureEdit()
        Me.bw = New System.ComponentModel.BackgroundWorker()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LblTimer = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PBReadData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picReadData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicLoadLayout.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblVersion
        '
        Me.LblVersion.Location = New System.Drawing.Point(13, 13)
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Size = New System.Drawing.Size(39, 13)
        Me.LblVersion.TabIndex = 0
        Me.LblVersion.Text = "Version:"
        Me.LblVersion.Visible = False
        '
        'LblVersionCaption
        '
        Me.LblVersionCaption.Location = New System.Drawing.Point(90, 13)
        Me.LblVersionCaption.Name = "LblVersionCaption"
        Me.LblVersionCaption.Size = New System.Drawing.Size(12, 13)
        Me.LblVersionCaption.TabIndex = 1
        Me.LblVersionCaption.Text = "..."
        Me.LblVersionCaption.Visible = False
        '
        'LblTemplateCaption
        '
        Me.LblTemplateCaption.Location = New System.Drawing.Point(90, 42)
        Me.LblTemplateCaption.Name = "LblTemplateCaption"
        Me.LblTemplateCaption.Size = New System.Drawing.Size(12, 13)
        Me.LblTemplateCaption.TabIndex = 3
        Me.LblTemplateCaption.Text = "..."
        Me.LblTemplateCaption.Visible = False
        '
        'LblTemplate
        '
        Me.LblTemplate.Location = New System.Drawing.Point(13, 42)
        Me.LblTemplate.Name = "LblTemplate"
        Me.LblTemplate.Size = New System.Drawing.Size(40, 13)
        Me.LblTemplate.TabIndex = 2
        Me.LblTemplate.Text = "Vorlage:"
        Me.LblTemplate.Visible = False
        '
        'PBReadData
        '
        Me.PBReadData.EditValue = 0
        Me.PBReadData.Location = New System.Drawing.Point(90, 84)
        Me.PBReadData.Name = "PBReadData"
        Me.PBReadData.Size = New System.Drawing.Size(161, 18)
        Me.PBReadData.TabIndex = 4
        Me.PBReadData.Visible = False
        '
        'LblReadData
        '
        Me.LblReadData.Location = New System.Drawing.Point(12, 84)
        Me.LblReadData.Name = "LblReadData"
        Me.LblReadData.Size = New System.Drawing.Size(61, 13)
        Me.LblReadData.TabIndex = 5
        Me.LblReadData.Text = "Daten lesen:"
        Me.LblReadData.Visible = False
        '
        'picReadData
        '
        Me.picReadData.EditValue = CType(resources.GetObject("picReadData.EditValue"), Object)
        Me.picReadData.Location = New System.Drawing.Point(90, 80)
        Me.picReadData.Name = "picReadData"
        Me.picReadData.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.picReadData.Size = New System.Drawing.Size(28, 22)
        Me.picReadData.TabIndex = 7
        Me.picReadData.Visible = False
        '
        'LblReadDataCaption
        '
        Me.LblReadDataCaption.Location = New System.Drawing.Point(124, 84)
        Me.LblReadDataCaption.Name = "LblReadDataCaption"
        Me.LblReadDataCaption.Size = New System.Drawing.Size(115, 13)
        Me.LblReadDataCaption.TabIndex = 8
        Me.LblReadDataCaption.Text = "{x} Datensätze geladen"
        Me.LblReadDataCaption.Visible = False
        '
        'LblLoadLayout
        '
        Me.LblLoadLayout.Location = New System.Drawing.Point(12, 125)
        Me.LblLoadLayout.Name = "LblLoadLayout"
        Me.LblLoadLayout.Size = New System.Drawing.Size(66, 13)
        Me.LblLoadLayout.TabIndex = 9
        Me.LblLoadLayout.Text = "Layout laden:"
        Me.LblLoadLayout.Visible = False
        '
        'PicLoadLayout
        '
        Me.PicLoadLayout.EditValue = CType(resources.GetObject("PicLoadLayout.EditValue"), Object)
        Me.PicLoadLayout.Location = New System.Drawing.Point(90, 120)
        Me.PicLoadLayout.Name = "PicLoadLayout"
        Me.PicLoadLayout.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PicLoadLayout.Size = New System.Drawing.Size(28, 22)
        Me.PicLoadLayout.TabIndex = 10
        Me.PicLoadLayout.Visible = False
        '
        'bw
        '
        '
        'Timer1
        '
        '
        'LblTimer
        '
        Me.LblTimer.Location = New System.Drawing.Point(271, 84)
        Me.LblTimer.Name = "LblTimer"
        Me.LblTimer.Size = New System.Drawing.Size(40, 13)
        Me.LblTimer.TabIndex = 11
        Me.LblTimer.Text = "0,0 Sek."
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(314, 163)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblTimer)
        Me.Controls.Add(Me.PicLoadLayout)
        Me.Controls.Add(Me.LblLoadLayout)
        Me.Controls.Add(Me.LblReadDataCaption)
        Me.Controls.Add(Me.picReadData)
        Me.Controls.Add(Me.LblReadData)
        Me.Controls.Add(Me.PBReadData)
        Me.Controls.Add(Me.LblTemplateCaption)
        Me.Controls.Add(Me.LblTemplate)
        Me.Controls.Add(Me.LblVersionCaption)
        Me.Controls.Add(Me.LblVersion)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Starte die Anwendung ..."
        Me.TopMost = True
        CType(Me.PBReadData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picReadData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicLoadLayout.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblVersionCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTemplateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTemplate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PBReadData As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents LblReadData As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picReadData As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents LblReadDataCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblLoadLayout As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PicLoadLayout As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LblTimer As DevExpress.XtraEditors.LabelControl
End Class
