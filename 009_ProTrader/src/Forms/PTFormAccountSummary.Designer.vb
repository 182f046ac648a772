Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormAccountSummary
    Inherits PTFormAccountsGrid

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelFilter As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PanelGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents ButtonUpdate As ProTrader.Controls.PTWaitButton
    Friend WithEvents ToolTip As ProTrader.Controls.PTStylableToolTip
    Friend WithEvents PTAccountSummaryGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTAccountSummaryGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormAccountSummary))
        Dim ColumnGridStyle As workspace.PTGridStyle = New workspace.PTGridStyle()
        Me.PanelFilter = New ProTrader.Controls.PTXtraPanel()
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.LabelAcc = New System.Windows.Forms.Label()
        Me.PanelGrid = New ProTrader.Controls.PTXtraPanel()
        Me.PTAccountSummaryGrid = New ProTrader.Controls.PTGridDE()
        Me.PTAccountSummaryGridView = New ProTrader.Controls.PTGridDEView()
        Me.PanelFilter.SuspendLayout()
        Me.PanelGrid.SuspendLayout()
        CType(Me.PTAccountSummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTAccountSummaryGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFilter
        '
        Me.PanelFilter.AutoScroll = True
        Me.PanelFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelFilter.Controls.Add(Me.AccountSelector)
        Me.PanelFilter.Controls.Add(Me.ButtonUpdate)
        Me.PanelFilter.Controls.Add(Me.LabelAcc)
        Me.PanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilter.Location = New System.Drawing.Point(0, 0)
        Me.PanelFilter.Name = "PanelFilter"
        Me.PanelFilter.Size = New System.Drawing.Size(408, 40)
        Me.PanelFilter.TabIndex = 2
        '
        'AccountSelector
        '
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(72, 8)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 21)
        Me.AccountSelector.TabIndex = 9
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(288, 8)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(112, 24)
        Me.ButtonUpdate.TabIndex = 7
        '
        'LabelAcc
        '
        Me.LabelAcc.AutoSize = True
        Me.LabelAcc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAcc.Location = New System.Drawing.Point(16, 10)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(45, 13)
        Me.LabelAcc.TabIndex = 6
        Me.LabelAcc.Text = "Label2"
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PTAccountSummaryGrid)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 40)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(408, 78)
        Me.PanelGrid.TabIndex = 3
        '
        'PTAccountSummaryGrid
        '
        Me.PTAccountSummaryGrid.Location = New System.Drawing.Point(290, 29)
        Me.PTAccountSummaryGrid.MainView = Me.PTAccountSummaryGridView
        Me.PTAccountSummaryGrid.Name = "PTAccountSummaryGrid"
        Me.PTAccountSummaryGrid.Size = New System.Drawing.Size(400, 200)
        Me.PTAccountSummaryGrid.TabIndex = 2
        Me.PTAccountSummaryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTAccountSummaryGridView})
        '
        'PTAccountSummaryGridView
        '
        Me.PTAccountSummaryGridView.Appearance.BandPanel.Options.UseFont = True
        Me.PTAccountSummaryGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.PTAccountSummaryGridView.Appearance.HorzLine.Options.UseBackColor = True
        Me.PTAccountSummaryGridView.Appearance.Row.Options.UseFont = True
        Me.PTAccountSummaryGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.PTAccountSummaryGridView.Appearance.VertLine.Options.UseBackColor = True
        Me.PTAccountSummaryGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PTAccountSummaryGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PTAccountSummaryGridView.GridControl = Me.PTAccountSummaryGrid
        Me.PTAccountSummaryGridView.MouseOverColumnFieldName = ""
        Me.PTAccountSummaryGridView.MouseOverRowHandle = -2147483648
        Me.PTAccountSummaryGridView.Name = "PTAccountSummaryGridView"
        Me.PTAccountSummaryGridView.OptionsCustomization.AllowFilter = False
        Me.PTAccountSummaryGridView.OptionsCustomization.AllowGroup = False
        Me.PTAccountSummaryGridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.PTAccountSummaryGridView.OptionsCustomization.AllowSort = False
        Me.PTAccountSummaryGridView.OptionsFilter.AllowFilterEditor = False
        Me.PTAccountSummaryGridView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PTAccountSummaryGridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.PTAccountSummaryGridView.OptionsSelection.EnableAppearanceHideSelection = False
        Me.PTAccountSummaryGridView.OptionsSelection.UseIndicatorForSelection = False
        Me.PTAccountSummaryGridView.Resizing = False
        Me.PTAccountSummaryGridView.SaveHeaderFont = Nothing
        Me.PTAccountSummaryGridView.SaveRowFont = Nothing
        Me.PTAccountSummaryGridView.ShowingPopup = False
        '
        'PTFormAccountSummary
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 118)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelFilter)
        Me.MinimumSize = New System.Drawing.Size(280, 0)
        Me.Name = "PTFormAccountSummary"
        Me.Text = "acc summ"
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PTAccountSummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTAccountSummaryGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
End Namespace
