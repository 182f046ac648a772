Namespace Forms
Partial Class PTFormOptionQuotes
    Inherits PTFormCashQuoteExp

    Private components As System.ComponentModel.IContainer
    Friend WithEvents PanelBottom As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PanelRadioTab As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PanelRadio As ProTrader.Controls.PTXtraPanel
    Friend WithEvents RadioButtonPuts As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCalls As System.Windows.Forms.RadioButton
    Friend WithEvents TabControlExpiries As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PanelOptionGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PtGridOptionDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridOptionView As ProTrader.Controls.PTGridDEView
    Friend WithEvents ToolTip As ProTrader.Controls.PTStylableToolTip
    Friend WithEvents ContextMenuEdit As ProTrader.Controls.PTContextMenuStrip
    Friend WithEvents MenuAddAlert As System.Windows.Forms.ToolStripMenuItem
    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelBottom = New ProTrader.Controls.PTXtraPanel()
        Me.PanelOptionGrid = New ProTrader.Controls.PTXtraPanel()
        Me.PanelRadioTab = New ProTrader.Controls.PTXtraPanel()
        Me.TabControlExpiries = New DevExpress.XtraTab.XtraTabControl()
        Me.PanelRadio = New ProTrader.Controls.PTXtraPanel()
        Me.RadioButtonPuts = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCalls = New System.Windows.Forms.RadioButton()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.ContextMenuEdit = New ProTrader.Controls.PTContextMenuStrip()
        Me.MenuAddAlert = New System.Windows.Forms.ToolStripMenuItem()
        Me.PtGridOptionDE = New ProTrader.Controls.PTGridDE()
        Me.PtGridOptionView = New ProTrader.Controls.PTGridDEView()
        Me.PanelBottom.SuspendLayout()
        Me.PanelOptionGrid.SuspendLayout()
        Me.PanelRadioTab.SuspendLayout()
        Me.TabControlExpiries.SuspendLayout()
        Me.PanelRadio.SuspendLayout()
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelBottom.Controls.Add(Me.PanelOptionGrid)
        Me.PanelBottom.Controls.Add(Me.PanelRadioTab)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 54)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(736, 192)
        Me.PanelBottom.TabIndex = 3
        '
        'PanelOptionGrid
        '
        Me.PanelOptionGrid.Controls.Add(Me.PtGridOptionDE)
        Me.PanelOptionGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelOptionGrid.Location = New System.Drawing.Point(0, 24)
        Me.PanelOptionGrid.Name = "PanelOptionGrid"
        Me.PanelOptionGrid.Size = New System.Drawing.Size(732, 164)
        Me.PanelOptionGrid.TabIndex = 6
        '
        'PtGridOptionDE
        '
        Me.PtGridOptionDE.AllowColumnAutoSize = True
        Me.PtGridOptionDE.Location = New System.Drawing.Point(0, 0)
        Me.PtGridOptionDE.MainView = Me.PtGridOptionView
        Me.PtGridOptionDE.Name = "PtGridOptionDE"
        Me.PtGridOptionDE.Size = New System.Drawing.Size(732, 164)
        Me.PtGridOptionDE.TabIndex = 4
        Me.PtGridOptionDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridOptionView})
        '
        'PtGridOptionView
        '
        Me.PtGridOptionView.GridControl = Me.PtGridOptionDE
        Me.PtGridOptionView.MouseOverColumnFieldName = ""
        Me.PtGridOptionView.MouseOverRowHandle = -2147483648
        Me.PtGridOptionView.Name = "PtGridOptionView"
        Me.PtGridOptionView.Resizing = False
        Me.PtGridOptionView.SaveHeaderFont = Nothing
        Me.PtGridOptionView.SaveRowFont = Nothing
        Me.PtGridOptionView.ShowingPopup = False
        '
        'PanelRadioTab
        '
        Me.PanelRadioTab.Controls.Add(Me.TabControlExpiries)
        Me.PanelRadioTab.Controls.Add(Me.PanelRadio)
        Me.PanelRadioTab.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRadioTab.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadioTab.Name = "PanelRadioTab"
        Me.PanelRadioTab.Size = New System.Drawing.Size(732, 24)
        Me.PanelRadioTab.TabIndex = 5
        '
        'TabControlExpiries
        '
        Me.TabControlExpiries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlExpiries.Location = New System.Drawing.Point(128, 0)
        Me.TabControlExpiries.Name = "TabControlExpiries"
        Me.TabControlExpiries.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlExpiries.SelectedTabPageIndex = 0
        Me.TabControlExpiries.Size = New System.Drawing.Size(604, 24)
        Me.TabControlExpiries.TabIndex = 6
        Me.TabControlExpiries.Visible = True
        Me.TabControlExpiries.LookAndFeel.UseDefaultLookAndFeel = False
        Me.TabControlExpiries.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
        '
        'PanelRadio
        '
        Me.PanelRadio.Controls.Add(Me.RadioButtonPuts)
        Me.PanelRadio.Controls.Add(Me.RadioButtonCalls)
        Me.PanelRadio.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelRadio.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadio.Name = "PanelRadio"
        Me.PanelRadio.Size = New System.Drawing.Size(128, 24)
        Me.PanelRadio.TabIndex = 5
        '
        'RadioButtonPuts
        '
        Me.RadioButtonPuts.Location = New System.Drawing.Point(72, 4)
        Me.RadioButtonPuts.Name = "RadioButtonPuts"
        Me.RadioButtonPuts.Size = New System.Drawing.Size(48, 16)
        Me.RadioButtonPuts.TabIndex = 1
        Me.RadioButtonPuts.Text = "puts"
        '
        'RadioButtonCalls
        '
        Me.RadioButtonCalls.Location = New System.Drawing.Point(8, 4)
        Me.RadioButtonCalls.Name = "RadioButtonCalls"
        Me.RadioButtonCalls.Size = New System.Drawing.Size(56, 16)
        Me.RadioButtonCalls.TabIndex = 0
        Me.RadioButtonCalls.Text = "calls"
        '
        'ContextMenuEdit
        '
        Me.ContextMenuEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuAddAlert})
        '
        'MenuAddAlert
        '
        Me.MenuAddAlert.MergeIndex = 0
        Me.MenuAddAlert.Text = "alert"
        '
        'PTFormOptionQuotes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(736, 246)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "PTFormOptionQuotes"
        Me.NormalLocation = New System.Drawing.Point(13, 13)
        Me.NormalSize = New System.Drawing.Size(744, 280)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "opt quote"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelOptionGrid.ResumeLayout(False)
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRadioTab.ResumeLayout(False)
        Me.TabControlExpiries.ResumeLayout(False)
        Me.PanelRadio.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
