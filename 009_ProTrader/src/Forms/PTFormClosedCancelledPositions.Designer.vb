Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PTFormClosedCancelledPositions
    Inherits PTFormAccountsGrid

        'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormClosedCancelledPositions))
        Dim GridStyle1 As ProTrader.workspace.PTGridStyle = New ProTrader.workspace.PTGridStyle()
        Me.PanelFilter = New ProTrader.Controls.PTXtraPanel()
        Me.DummyTextBox = New System.Windows.Forms.TextBox()
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.DateTimePicker = New ProTrader.Controls.PTDateTimePicker()
        Me.ComboBoxDate = New ProTrader.Controls.PTStylableLookUpEdit()
        Me.LabelByDate = New System.Windows.Forms.Label()
        Me.LabelAcc = New System.Windows.Forms.Label()
        Me.PanelGrid = New ProTrader.Controls.PTXtraPanel()
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.PTClosedPositionsGrid = New ProTrader.Controls.PTGridDE()
        Me.PTClosedPositionsGridView = New ProTrader.Controls.PTGridDEView()
        Me.PanelFilter.SuspendLayout()
        Me.PanelGrid.SuspendLayout()
        CType(Me.PTClosedPositionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTClosedPositionsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFilter
        '
        Me.PanelFilter.AutoScroll = True
        Me.PanelFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelFilter.Controls.Add(Me.DummyTextBox)
        Me.PanelFilter.Controls.Add(Me.AccountSelector)
        Me.PanelFilter.Controls.Add(Me.ButtonUpdate)
        Me.PanelFilter.Controls.Add(Me.DateTimePicker)
        Me.PanelFilter.Controls.Add(Me.ComboBoxDate)
        Me.PanelFilter.Controls.Add(Me.LabelByDate)
        Me.PanelFilter.Controls.Add(Me.LabelAcc)
        Me.PanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilter.Location = New System.Drawing.Point(0, 0)
        Me.PanelFilter.Name = "PanelFilter"
        Me.PanelFilter.Size = New System.Drawing.Size(936, 40)
        Me.PanelFilter.TabIndex = 0
        '
        'DummyTextBox
        '
        Me.DummyTextBox.Location = New System.Drawing.Point(-90, 8)
        Me.DummyTextBox.Name = "DummyTextBox"
        Me.DummyTextBox.ReadOnly = True
        Me.DummyTextBox.Size = New System.Drawing.Size(0, 20)
        Me.DummyTextBox.TabIndex = 0
        '
        'AccountSelector
        '
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(287, 9)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 20)
        Me.AccountSelector.TabIndex = 13
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(495, 9)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(110, 23)
        Me.ButtonUpdate.TabIndex = 10
        '
        'DateTimePicker
        '
        Me.DateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker.Location = New System.Drawing.Point(167, 9)
        Me.DateTimePicker.Name = "DateTimePicker"
        Me.DateTimePicker.Size = New System.Drawing.Size(104, 20)
        Me.DateTimePicker.AllowFutureDates = False
        Me.DateTimePicker.TabIndex = 9
        '
        'ComboBoxDate
        '
        Me.ComboBoxDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDate.Location = New System.Drawing.Point(63, 9)
        Me.ComboBoxDate.Name = "ComboBoxDate"
        Me.ComboBoxDate.Size = New System.Drawing.Size(88, 21)
        Me.ComboBoxDate.TabIndex = 8
        '
        'LabelByDate
        '
        Me.LabelByDate.AutoSize = True
        Me.LabelByDate.Location = New System.Drawing.Point(7, 11)
        Me.LabelByDate.Name = "LabelByDate"
        Me.LabelByDate.Size = New System.Drawing.Size(39, 13)
        Me.LabelByDate.TabIndex = 7
        Me.LabelByDate.Text = "Label1"
        '
        'LabelAcc
        '
        Me.LabelAcc.AutoSize = True
        Me.LabelAcc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAcc.Location = New System.Drawing.Point(239, 11)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(45, 13)
        Me.LabelAcc.TabIndex = 6
        Me.LabelAcc.Text = "Label2"
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PTClosedPositionsGrid)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 40)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(936, 226)
        Me.PanelGrid.TabIndex = 3
        '
        'PTClosedPositionsGrid
        '
        Me.PTClosedPositionsGrid.Location = New System.Drawing.Point(373, 0)
        Me.PTClosedPositionsGrid.MainView = Me.PTClosedPositionsGridView
        Me.PTClosedPositionsGrid.Name = "PTClosedPositionsGrid"
        Me.PTClosedPositionsGrid.Size = New System.Drawing.Size(400, 200)
        Me.PTClosedPositionsGrid.TabIndex = 2
        Me.PTClosedPositionsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTClosedPositionsGridView})
        '
        'PTClosedPositionsGridView
        '
        Me.PTClosedPositionsGridView.GridControl = Me.PTClosedPositionsGrid
        Me.PTClosedPositionsGridView.MouseOverColumnFieldName = ""
        Me.PTClosedPositionsGridView.MouseOverRowHandle = -2147483648
        Me.PTClosedPositionsGridView.Name = "PTClosedPositionsGridView"
        Me.PTClosedPositionsGridView.Resizing = False
        Me.PTClosedPositionsGridView.SaveHeaderFont = Nothing
        Me.PTClosedPositionsGridView.SaveRowFont = Nothing
        Me.PTClosedPositionsGridView.ShowingPopup = False
        '
        'PTFormClosedCancelledPositions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(936, 266)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelFilter)
        Me.Name = "PTFormClosedCancelledPositions"
        Me.Text = "closed/cancelled"
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PTClosedPositionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTClosedPositionsGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelFilter As ProTrader.Controls.PTXtraPanel
    Friend WithEvents DateTimePicker As ProTrader.Controls.PTDateTimePicker
    Friend WithEvents ComboBoxDate As ProTrader.Controls.PTStylableLookUpEdit
    Friend WithEvents LabelByDate As System.Windows.Forms.Label
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents PanelGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents ToolTip As ProTrader.Controls.PTStylableToolTip
    Friend WithEvents ButtonUpdate As ProTrader.Controls.PTWaitButton
    Friend WithEvents DummyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PTClosedPositionsGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTClosedPositionsGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector
End Class
End Namespace
