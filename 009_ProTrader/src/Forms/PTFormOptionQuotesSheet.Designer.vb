Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormOptionQuotesSheet
    Inherits PTFormCashQuoteExp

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

    Friend WithEvents PanelBottom As Controls.PTXtraPanel
    Friend WithEvents PanelOptionGrid As Controls.PTXtraPanel
    Friend WithEvents PtGridOptionDE As Controls.PTGridDE
    Friend WithEvents PtGridOptionView As Controls.PTGridDEView
    Friend WithEvents PanelRadioTab As Controls.PTXtraPanel
    Friend WithEvents PanelRadio As Controls.PTXtraPanel
    Friend WithEvents RadioButtonPuts As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonUpdate As Controls.PTWaitButton
    Friend WithEvents RadioButtonCalls As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip As Controls.PTStylableToolTip
    Friend WithEvents ContextMenuEdit As Controls.PTContextMenuStrip
    Friend WithEvents MenuAddAlert As System.Windows.Forms.ToolStripMenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormOptionQuotesSheet))
        Me.PanelBottom = New ProTrader.Controls.PTXtraPanel()
        Me.PanelOptionGrid = New ProTrader.Controls.PTXtraPanel()
        Me.PtGridOptionDE = New ProTrader.Controls.PTGridDE()
        Me.PtGridOptionView = New ProTrader.Controls.PTGridDEView()
        Me.PanelRadioTab = New ProTrader.Controls.PTXtraPanel()
        Me.PanelRadio = New ProTrader.Controls.PTXtraPanel()
        Me.RadioButtonPuts = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCalls = New System.Windows.Forms.RadioButton()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.ContextMenuEdit = New ProTrader.Controls.PTContextMenuStrip()
        Me.MenuAddAlert = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelBottom.SuspendLayout()
        Me.PanelOptionGrid.SuspendLayout()
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRadioTab.SuspendLayout()
        Me.PanelRadio.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelBottom.Controls.Add(Me.PanelOptionGrid)
        Me.PanelBottom.Controls.Add(Me.PanelRadioTab)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 38)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(528, 192)
        Me.PanelBottom.TabIndex = 4
        '
        'PanelOptionGrid
        '
        Me.PanelOptionGrid.Controls.Add(Me.PtGridOptionDE)
        Me.PanelOptionGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelOptionGrid.Location = New System.Drawing.Point(0, 48)
        Me.PanelOptionGrid.Name = "PanelOptionGrid"
        Me.PanelOptionGrid.Size = New System.Drawing.Size(524, 140)
        Me.PanelOptionGrid.TabIndex = 6
        '
        'PtGridOptionDE
        '
        Me.PtGridOptionDE.AllowColumnAutoSize = True
        Me.PtGridOptionDE.Location = New System.Drawing.Point(0, 0)
        Me.PtGridOptionDE.MainView = Me.PtGridOptionView
        Me.PtGridOptionDE.Name = "PtGridOptionDE"
        Me.PtGridOptionDE.Size = New System.Drawing.Size(1200, 140)
        Me.PtGridOptionDE.TabIndex = 4
        Me.PtGridOptionDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridOptionView})
        '
        'PtGridOptionView
        '
        Me.PtGridOptionView.GridControl = Me.PtGridOptionDE
        Me.PtGridOptionView.MouseOverColumnFieldName = ""
        Me.PtGridOptionView.MouseOverRowHandle = Global.System.Int32.MinValue
        Me.PtGridOptionView.Name = "PtGridOptionView"
        Me.PtGridOptionView.Resizing = False
        Me.PtGridOptionView.SaveHeaderFont = Nothing
        Me.PtGridOptionView.SaveRowFont = Nothing
        Me.PtGridOptionView.ShowingPopup = False
        Me.PtGridOptionView.OptionsCustomization.AllowColumnMoving = False
        '
        'PanelRadioTab
        '
        Me.PanelRadioTab.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelRadioTab.Controls.Add(Me.PanelRadio)
        Me.PanelRadioTab.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRadioTab.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadioTab.Name = "PanelRadioTab"
        Me.PanelRadioTab.Size = New System.Drawing.Size(524, 29)
        Me.PanelRadioTab.TabIndex = 5
        '
        'PanelRadio
        '
        Me.PanelRadio.Controls.Add(Me.RadioButtonPuts)
        Me.PanelRadio.Controls.Add(Me.RadioButtonCalls)
        Me.PanelRadio.Controls.Add(Me.ButtonUpdate)
        Me.PanelRadio.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadio.Name = "PanelRadio"
        Me.PanelRadio.Size = New System.Drawing.Size(400, 24)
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
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(140, 0)
        Me.ButtonUpdate.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(112, 24)
        Me.ButtonUpdate.TabIndex = 2
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 86400000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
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
        'PTFormOptionQuotesSheet
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(528, 230)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "PTFormOptionQuotesSheet"
        Me.Text = "opt quotes sheet"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelOptionGrid.ResumeLayout(False)
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRadioTab.ResumeLayout(False)
        Me.PanelRadio.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
