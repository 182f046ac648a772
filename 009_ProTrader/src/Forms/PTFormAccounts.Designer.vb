Namespace Forms
Partial Class PTFormAccounts

    Friend WithEvents PanelFilter As ProTrader.Controls.PTXtraPanel
    Friend WithEvents LabelAcc As System.Windows.Forms.Label

    Friend WithEvents PanelGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents ButtonUpdate As ProTrader.Controls.PTWaitButton
    Friend WithEvents ToolTip As ProTrader.Controls.PTStylableToolTip
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector
    Friend WithEvents ContextMenuRow As ProTrader.Controls.PTContextMenuStrip
    Friend WithEvents MenuItemOpenPositions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFormView As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents PTAccountGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTAccountGridView As ProTrader.Controls.PTGridDEView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelFilter = New ProTrader.Controls.PTXtraPanel()
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.LabelAcc = New System.Windows.Forms.Label()
        Me.PanelGrid = New ProTrader.Controls.PTXtraPanel()
        Me.PTAccountGrid = New ProTrader.Controls.PTGridDE()
        Me.PTAccountGridView = New ProTrader.Controls.PTGridDEView()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.ContextMenuRow = New ProTrader.Controls.PTContextMenuStrip()
        Me.MenuItemOpenPositions = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemFormView = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelFilter.SuspendLayout()
        Me.PanelGrid.SuspendLayout()
        CType(Me.PTAccountGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTAccountGridView, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.PanelFilter.Size = New System.Drawing.Size(624, 34)
        Me.PanelFilter.Visible = True
        Me.PanelFilter.TabIndex = 3
        '
        'AccountSelector
        '
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(53, 3)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 21)
        Me.AccountSelector.TabIndex = 9
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(251, 3)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(112, 24)
        Me.ButtonUpdate.TabIndex = 7
        '
        'LabelAcc
        '
        Me.LabelAcc.AutoSize = True
        Me.LabelAcc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAcc.Location = New System.Drawing.Point(5, 6)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(32, 13)
        Me.LabelAcc.TabIndex = 6
        Me.LabelAcc.Text = "acct"
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PTAccountGrid)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 31)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(624, 47)
        Me.PanelGrid.TabIndex = 4
        '
        'PTAccountGrid
        '
        Me.PTAccountGrid.Location = New System.Drawing.Point(505, -174)
        Me.PTAccountGrid.MainView = Me.PTAccountGridView
        Me.PTAccountGrid.Name = "PTAccountGrid"
        Me.PTAccountGrid.Size = New System.Drawing.Size(400, 200)
        Me.PTAccountGrid.TabIndex = 3
        Me.PTAccountGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTAccountGridView})
        '
        'PTAccountGridView
        '
        Me.PTAccountGridView.Appearance.BandPanel.Options.UseFont = True
        Me.PTAccountGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.PTAccountGridView.Appearance.HorzLine.Options.UseBackColor = True
        Me.PTAccountGridView.Appearance.Row.Options.UseFont = True
        Me.PTAccountGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.PTAccountGridView.Appearance.VertLine.Options.UseBackColor = True
        Me.PTAccountGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PTAccountGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PTAccountGridView.GridControl = Me.PTAccountGrid
        Me.PTAccountGridView.MouseOverColumnFieldName = ""
        Me.PTAccountGridView.MouseOverRowHandle = -2147483648
        Me.PTAccountGridView.Name = "PTAccountGridView"
        Me.PTAccountGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDown
        Me.PTAccountGridView.OptionsCustomization.AllowFilter = False
        Me.PTAccountGridView.OptionsCustomization.AllowGroup = False
        Me.PTAccountGridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.PTAccountGridView.OptionsCustomization.AllowSort = False
        Me.PTAccountGridView.OptionsFilter.AllowFilterEditor = False
        Me.PTAccountGridView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PTAccountGridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.PTAccountGridView.OptionsSelection.EnableAppearanceHideSelection = False
        Me.PTAccountGridView.OptionsSelection.UseIndicatorForSelection = False
        Me.PTAccountGridView.Resizing = False
        Me.PTAccountGridView.SaveHeaderFont = Nothing
        Me.PTAccountGridView.SaveRowFont = Nothing
        Me.PTAccountGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.PTAccountGridView.ShowingPopup = False
        '
        'MenuItemOpenPositions
        '
        Me.MenuItemOpenPositions.MergeIndex = -1
        Me.MenuItemOpenPositions.Text = ""
        '
        'MenuItemFormView
        '
        Me.MenuItemFormView.MergeIndex = -1
        Me.MenuItemFormView.Text = ""
        '
        'PTFormAccounts
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(624, 78)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelFilter)
        Me.MinimumSize = New System.Drawing.Size(100, 40)
        Me.Name = "PTFormAccounts"
        Me.Text = "accounts"
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PTAccountGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTAccountGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
