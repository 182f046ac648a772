Namespace Forms
Partial Class PTFormNew
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If Not Main.workspace Is Nothing Then
                RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabPageGeneral As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TabPageDealer As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ButtonOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ElementHostGeneral As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents ElementHostDealer As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents TabControlTemplates As DevExpress.XtraTab.XtraTabControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControlTemplates = New DevExpress.XtraTab.XtraTabControl()
        Me.TabPageGeneral = New DevExpress.XtraTab.XtraTabPage()
        Me.ElementHostGeneral = New System.Windows.Forms.Integration.ElementHost()
        Me.TabPageDealer = New DevExpress.XtraTab.XtraTabPage()
        Me.ElementHostDealer = New System.Windows.Forms.Integration.ElementHost()
        Me.ButtonOk = New DevExpress.XtraEditors.SimpleButton()
        Me.ButtonCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.TabControlTemplates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlTemplates.SuspendLayout()
        Me.TabPageGeneral.SuspendLayout()
        Me.TabPageDealer.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlTemplates
        '
        Me.TabControlTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlTemplates.Location = New System.Drawing.Point(10, 10)
        Me.TabControlTemplates.LookAndFeel.UseDefaultLookAndFeel = False
        Me.TabControlTemplates.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
        Me.TabControlTemplates.Name = "TabControlTemplates"
        Me.TabControlTemplates.SelectedTabPage = Me.TabPageGeneral
        Me.TabControlTemplates.Size = New System.Drawing.Size(585, 205)
        Me.TabControlTemplates.TabIndex = 0
        Me.TabControlTemplates.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabPageGeneral, Me.TabPageDealer})
        '
        'TabPageGeneral
        '
        Me.TabPageGeneral.Controls.Add(Me.ElementHostGeneral)
        Me.TabPageGeneral.Name = "TabPageGeneral"
        Me.TabPageGeneral.Size = New System.Drawing.Size(578, 176)
        Me.TabPageGeneral.Text = "gen"
        '
        'ElementHostGeneral
        '
        Me.ElementHostGeneral.Location = New System.Drawing.Point(4, 4)
        Me.ElementHostGeneral.Name = "ElementHostGeneral"
        Me.ElementHostGeneral.Size = New System.Drawing.Size(442, 124)
        Me.ElementHostGeneral.TabIndex = 0
        Me.ElementHostGeneral.Text = "ElementHost1"
        Me.ElementHostGeneral.Child = Nothing
        '
        'TabPageDealer
        '
        Me.TabPageDealer.Controls.Add(Me.ElementHostDealer)
        Me.TabPageDealer.Name = "TabPageDealer"
        Me.TabPageDealer.Size = New System.Drawing.Size(578, 170)
        Me.TabPageDealer.Text = "de"
        '
        'ElementHostDealer
        '
        Me.ElementHostDealer.Location = New System.Drawing.Point(4, 3)
        Me.ElementHostDealer.Name = "ElementHostDealer"
        Me.ElementHostDealer.Size = New System.Drawing.Size(442, 125)
        Me.ElementHostDealer.TabIndex = 1
        Me.ElementHostDealer.Text = "ElementHost1"
        Me.ElementHostDealer.Child = Nothing
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.Location = New System.Drawing.Point(16, 229)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 23)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "Button1"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(120, 229)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Button2"
        '
        'PTFormNew
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(603, 261)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TabControlTemplates)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTFormNew"
        Me.NormalLocation = New System.Drawing.Point(13, 13)
        Me.NormalSize = New System.Drawing.Size(480, 248)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "new"
        CType(Me.TabControlTemplates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlTemplates.ResumeLayout(False)
        Me.TabPageGeneral.ResumeLayout(False)
        Me.TabPageDealer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
