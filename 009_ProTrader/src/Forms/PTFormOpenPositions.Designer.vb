Namespace Forms
Partial Class PTFormOpenPositions
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents ToolTip As Controls.PTStylableToolTip
    Friend WithEvents ButtonUpdate As Controls.PTWaitButton
    Friend WithEvents AccountSelector As Controls.PTAccountSelector
    Friend WithEvents MenuItemCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemCloseSelected As System.Windows.Forms.ToolStripMenuItem
    Friend MenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents PanelFilter As Controls.PTXtraPanel
    Friend WithEvents DummyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ShowChartMenuItem As ToolStripMenuItem
    Friend WithEvents ShowChartTicksMenuItem As ToolStripMenuItem
    Friend WithEvents ShowChartOneMinuteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartTwoMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartFiveMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartFifteenMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartThirtyMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartSixtyMinutesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartDailyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChartExpirysMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PTOpenPositionsGrid As Controls.PTGridDE
    Friend WithEvents PTOpenPositionsGridView As Controls.PTGridDEView
    Protected WithEvents PanelGrid As Controls.PTXtraPanel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim PTOpenPositionsGridStyle As ProTrader.workspace.PTGridStyle = New ProTrader.workspace.PTGridStyle()
        Me.PanelFilter = New ProTrader.Controls.PTXtraPanel()
        Me.DummyTextBox = New System.Windows.Forms.TextBox()
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.LabelAcc = New System.Windows.Forms.Label()
        Me.PanelGrid = New ProTrader.Controls.PTXtraPanel()
        Me.PTOpenPositionsGrid = New ProTrader.Controls.PTGridDE()
        Me.PTOpenPositionsGridView = New ProTrader.Controls.PTGridDEView()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.MenuItemCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemChange = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItemCloseSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartTicksMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartOneMinuteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartTwoMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartFiveMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartFifteenMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartThirtyMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartSixtyMinutesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartDailyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChartExpirysMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelFilter.SuspendLayout()
        Me.PanelGrid.SuspendLayout()
        CType(Me.PTOpenPositionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTOpenPositionsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFilter
        '
        Me.PanelFilter.AutoScroll = True
        Me.PanelFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelFilter.Controls.Add(Me.DummyTextBox)
        Me.PanelFilter.Controls.Add(Me.AccountSelector)
        Me.PanelFilter.Controls.Add(Me.ButtonUpdate)
        Me.PanelFilter.Controls.Add(Me.LabelAcc)
        Me.PanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilter.Location = New System.Drawing.Point(0, 0)
        Me.PanelFilter.Name = "PanelFilter"
        Me.PanelFilter.Size = New System.Drawing.Size(936, 40)
        Me.PanelFilter.TabIndex = 1
        '
        'DummyTextBox
        '
        Me.DummyTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DummyTextBox.Location = New System.Drawing.Point(4, 8)
        Me.DummyTextBox.Name = "DummyTextBox"
        Me.DummyTextBox.ReadOnly = True
        Me.DummyTextBox.Size = New System.Drawing.Size(0, 13)
        Me.DummyTextBox.TabIndex = 0
        '
        'AccountSelector
        '
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(57, 7)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 25)
        Me.AccountSelector.TabIndex = 11
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(262, 6)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(110, 23)
        Me.ButtonUpdate.TabIndex = 10
        '
        'LabelAcc
        '
        Me.LabelAcc.AutoSize = True
        Me.LabelAcc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAcc.Location = New System.Drawing.Point(9, 11)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(45, 13)
        Me.LabelAcc.TabIndex = 6
        Me.LabelAcc.Text = "Label2"
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PTOpenPositionsGrid)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 40)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(936, 374)
        Me.PanelGrid.TabIndex = 2
        '
        'PTOpenPositionsGrid
        '
        Me.PTOpenPositionsGrid.Location = New System.Drawing.Point(29, 10)
        Me.PTOpenPositionsGrid.MainView = Me.PTOpenPositionsGridView
        Me.PTOpenPositionsGrid.Name = "PTOpenPositionsGrid"
        Me.PTOpenPositionsGrid.Size = New System.Drawing.Size(91, 54)
        Me.PTOpenPositionsGrid.TabIndex = 0
        Me.PTOpenPositionsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTOpenPositionsGridView})
        '
        'PTOpenPositionsGridView
        '
        Me.PTOpenPositionsGridView.Appearance.BandPanel.Options.UseFont = True
        Me.PTOpenPositionsGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.PTOpenPositionsGridView.Appearance.HorzLine.Options.UseBackColor = True
        Me.PTOpenPositionsGridView.Appearance.Row.Options.UseFont = True
        Me.PTOpenPositionsGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.PTOpenPositionsGridView.Appearance.VertLine.Options.UseBackColor = True
        Me.PTOpenPositionsGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PTOpenPositionsGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PTOpenPositionsGridView.GridControl = Me.PTOpenPositionsGrid
        Me.PTOpenPositionsGridView.MouseOverColumnFieldName = ""
        Me.PTOpenPositionsGridView.MouseOverRowHandle = System.Int32.MinValue
        Me.PTOpenPositionsGridView.Name = "PTOpenPositionsGridView"
        Me.PTOpenPositionsGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp
        Me.PTOpenPositionsGridView.OptionsCustomization.AllowFilter = False
        Me.PTOpenPositionsGridView.OptionsCustomization.AllowGroup = False
        Me.PTOpenPositionsGridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.PTOpenPositionsGridView.OptionsCustomization.AllowSort = False
        Me.PTOpenPositionsGridView.OptionsFilter.AllowFilterEditor = False
        Me.PTOpenPositionsGridView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PTOpenPositionsGridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.PTOpenPositionsGridView.OptionsSelection.EnableAppearanceHideSelection = False
        Me.PTOpenPositionsGridView.OptionsSelection.UseIndicatorForSelection = False
        Me.PTOpenPositionsGridView.Resizing = False
        Me.PTOpenPositionsGridView.SaveHeaderFont = Nothing
        Me.PTOpenPositionsGridView.SaveRowFont = Nothing
        Me.PTOpenPositionsGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.PTOpenPositionsGridView.ShowingPopup = False
        '
        'ToolTip
        '
        '
        'MenuItemCancel
        '
        Me.MenuItemCancel.MergeIndex = 0
        Me.MenuItemCancel.Text = "cancel"
        '
        'MenuItemChange
        '
        Me.MenuItemChange.MergeIndex = 1
        Me.MenuItemChange.Text = "change"
        '
        'MenuItemClose
        '
        Me.MenuItemClose.MergeIndex = 2
        Me.MenuItemClose.Text = "close"
        '
        'MenuItem1
        '
        Me.MenuItem1.MergeIndex = 3
        Me.MenuItem1.Text = "-"
        '
        'MenuItemCloseSelected
        '
        Me.MenuItemCloseSelected.MergeIndex = 4
        Me.MenuItemCloseSelected.Text = "close sel"
        '
        'ShowChartMenuItem
        '
        Me.ShowChartMenuItem.MergeIndex = 5
        Me.ShowChartMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowChartTicksMenuItem, Me.ShowChartOneMinuteMenuItem, Me.ShowChartTwoMinutesMenuItem, Me.ShowChartFiveMinutesMenuItem, Me.ShowChartFifteenMinutesMenuItem, Me.ShowChartThirtyMinutesMenuItem, Me.ShowChartSixtyMinutesMenuItem, Me.ShowChartDailyMenuItem, Me.ShowChartExpirysMenuItem})
        Me.ShowChartMenuItem.Text = "Show Chart"
        '
        'ShowChartTicksMenuItem
        '
        Me.ShowChartTicksMenuItem.MergeIndex = 0
        Me.ShowChartTicksMenuItem.Text = "&Ticks"
        '
        'ShowChartOneMinuteMenuItem
        '
        Me.ShowChartOneMinuteMenuItem.MergeIndex = 1
        Me.ShowChartOneMinuteMenuItem.Text = "&One Minute"
        '
        'ShowChartTwoMinutesMenuItem
        '
        Me.ShowChartTwoMinutesMenuItem.MergeIndex = 2
        Me.ShowChartTwoMinutesMenuItem.Text = "T&wo Miniutes"
        '
        'ShowChartFiveMinutesMenuItem
        '
        Me.ShowChartFiveMinutesMenuItem.MergeIndex = 3
        Me.ShowChartFiveMinutesMenuItem.Text = "&Five Minutes"
        '
        'ShowChartFifteenMinutesMenuItem
        '
        Me.ShowChartFifteenMinutesMenuItem.MergeIndex = 4
        Me.ShowChartFifteenMinutesMenuItem.Text = "&15 Minutes"
        '
        'ShowChartThirtyMinutesMenuItem
        '
        Me.ShowChartThirtyMinutesMenuItem.MergeIndex = 5
        Me.ShowChartThirtyMinutesMenuItem.Text = "&30 Minutes"
        '
        'ShowChartSixtyMinutesMenuItem
        '
        Me.ShowChartSixtyMinutesMenuItem.MergeIndex = 6
        Me.ShowChartSixtyMinutesMenuItem.Text = "&60 Minutes"
        '
        'ShowChartDailyMenuItem
        '
        Me.ShowChartDailyMenuItem.MergeIndex = 7
        Me.ShowChartDailyMenuItem.Text = "&Daily"
        '
        'ShowChartExpirysMenuItem
        '
        Me.ShowChartExpirysMenuItem.MergeIndex = 8
        Me.ShowChartExpirysMenuItem.Text = "&Expirys"
        '
        'PTFormOpenPositions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(936, 414)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelFilter)
        Me.Name = "PTFormOpenPositions"
        Me.Text = "open pos"
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PTOpenPositionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTOpenPositionsGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
