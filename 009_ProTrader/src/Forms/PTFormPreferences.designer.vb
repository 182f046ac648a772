Namespace Forms
Partial Class PTFormPreferences
    Inherits PTForm

    'Designer
    'Do not delete, rename, move,change or modify

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If components IsNot Nothing Then
                components.Dispose()
            End If

            If mWorkspace IsNot Nothing Then RemoveHandler mWorkspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(PTFormPreferences))
        Me.PanelBottom = New Controls.PTXtraPanel()
        Me.ButtonApply = New DevExpress.XtraEditors.SimpleButton()
        Me.ButtonCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.ButtonOK = New DevExpress.XtraEditors.SimpleButton()
        Me.ButtonReload = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelLeft = New Controls.PTXtraPanel()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.PanelRight = New Controls.PTXtraPanel()
        Me.SplitterVertical = New System.Windows.Forms.Splitter()
        Me.ToolTip = New Controls.PTStylableToolTip(Me.components)
        Me.ImageList16 = New ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonApply)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonReload)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 237)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(812, 56)
        Me.PanelBottom.TabIndex = 1
        '
        'ButtonReload
        '
        Me.ButtonReload.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonReload.Location = New System.Drawing.Point(720, 16)
        Me.ButtonReload.Name = "ButtonReload"
        Me.ButtonReload.Size = New System.Drawing.Size(75, 23)
        Me.ButtonReload.TabIndex = 5
        Me.ButtonReload.Text = "reload"
        '
        'ButtonApply
        '
        Me.ButtonApply.Location = New System.Drawing.Point(224, 16)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(75, 23)
        Me.ButtonApply.TabIndex = 4
        Me.ButtonApply.Text = "apply"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(124, 16)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Button2"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(24, 16)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "Button1"
        '
        'PanelLeft
        '
        Me.PanelLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelLeft.Controls.Add(Me.TreeView)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(236, 237)
        Me.PanelLeft.TabIndex = 2
        '
        'TreeView
        '
        Me.TreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView.HideSelection = False
        Me.TreeView.Location = New System.Drawing.Point(8, 8)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.Size = New System.Drawing.Size(214, 219)
        Me.TreeView.TabIndex = 0
        '
        'PanelRight
        '
        Me.PanelRight.AutoScroll = True
        Me.PanelRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(236, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(576, 237)
        Me.PanelRight.TabIndex = 3
        '
        'SplitterVertical
        '
        Me.SplitterVertical.BackColor = System.Drawing.SystemColors.Control
        Me.SplitterVertical.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterVertical.Location = New System.Drawing.Point(236, 0)
        Me.SplitterVertical.Name = "SplitterVertical"
        Me.SplitterVertical.Size = New System.Drawing.Size(6, 237)
        Me.SplitterVertical.TabIndex = 4
        Me.SplitterVertical.TabStop = False
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "")
        Me.ImageList16.Images.SetKeyName(1, "")
        '
        'PTFormPreferences
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(812, 293)
        Me.Controls.Add(Me.SplitterVertical)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.PanelBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTFormPreferences"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelLeft.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelBottom As Controls.PTXtraPanel
    Friend WithEvents PanelLeft As Controls.PTXtraPanel
    Friend WithEvents PanelRight As Controls.PTXtraPanel
    Friend WithEvents SplitterVertical As System.Windows.Forms.Splitter
    Friend WithEvents ToolTip As Controls.PTStylableToolTip
    Friend WithEvents TreeView As System.Windows.Forms.TreeView
    Friend WithEvents ButtonCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonApply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonReload As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ImageList16 As ImageList
End Class
End Namespace
