Namespace Forms
Partial Class PTFormConfiguration
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Main.ptApplication.OnLPConfigurationUpdate, AddressOf OnUpdate
            RemoveHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnUpdate
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelFilter As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PanelGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PtGridDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridView As ProTrader.Controls.PTGridDEView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormConfiguration))
        Me.PanelFilter = New ProTrader.Controls.PTXtraPanel
        Me.cboCategories = New ProTrader.Controls.PTStylableLookUpEdit
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnUpdatePersonView = New DevExpress.XtraEditors.SimpleButton
        Me.rdoViewPer = New System.Windows.Forms.RadioButton
        Me.rdoViewAll = New System.Windows.Forms.RadioButton
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector
        Me.cboClassifications = New ProTrader.Controls.PTStylableLookUpEdit
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelGrid = New ProTrader.Controls.PTXtraPanel
        Me.PtGridDE = New ProTrader.Controls.PTGridDE
        Me.PtGridView = New ProTrader.Controls.PTGridDEView
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.PanelFilter.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PanelGrid.SuspendLayout()
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelFilter
        '
        Me.PanelFilter.AutoScroll = True
        Me.PanelFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelFilter.Controls.Add(Me.cboCategories)
        Me.PanelFilter.Controls.Add(Me.GroupBox1)
        Me.PanelFilter.Controls.Add(Me.cboClassifications)
        Me.PanelFilter.Controls.Add(Me.Label1)
        Me.PanelFilter.Controls.Add(Me.Label2)
        Me.PanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFilter.Location = New System.Drawing.Point(0, 0)
        Me.PanelFilter.Name = "PanelFilter"
        Me.PanelFilter.Size = New System.Drawing.Size(763, 98)
        Me.PanelFilter.TabIndex = 2
        '
        'cboCategories
        '
        Me.cboCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCategories.Location = New System.Drawing.Point(396, 66)
        Me.cboCategories.Name = "cboCategories"
        Me.cboCategories.Size = New System.Drawing.Size(199, 21)
        Me.cboCategories.TabIndex = 14
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnUpdatePersonView)
        Me.GroupBox1.Controls.Add(Me.rdoViewPer)
        Me.GroupBox1.Controls.Add(Me.rdoViewAll)
        Me.GroupBox1.Controls.Add(Me.AccountSelector)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(611, 43)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        '
        'btnUpdatePersonView
        '
        Me.btnUpdatePersonView.Enabled = False
        Me.btnUpdatePersonView.Location = New System.Drawing.Point(530, 11)
        Me.btnUpdatePersonView.Name = "btnUpdatePersonView"
        Me.btnUpdatePersonView.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdatePersonView.TabIndex = 16
        Me.btnUpdatePersonView.Text = "Update"
        '
        'rdoViewPer
        '
        Me.rdoViewPer.AutoSize = True
        Me.rdoViewPer.Location = New System.Drawing.Point(173, 14)
        Me.rdoViewPer.Name = "rdoViewPer"
        Me.rdoViewPer.Size = New System.Drawing.Size(109, 17)
        Me.rdoViewPer.TabIndex = 15
        Me.rdoViewPer.Text = "View for Account:"
        Me.rdoViewPer.UseVisualStyleBackColor = True
        '
        'rdoViewAll
        '
        Me.rdoViewAll.AutoSize = True
        Me.rdoViewAll.Checked = True
        Me.rdoViewAll.Location = New System.Drawing.Point(12, 14)
        Me.rdoViewAll.Name = "rdoViewAll"
        Me.rdoViewAll.Size = New System.Drawing.Size(132, 17)
        Me.rdoViewAll.TabIndex = 14
        Me.rdoViewAll.TabStop = True
        Me.rdoViewAll.Text = "View All Configurations"
        Me.rdoViewAll.UseVisualStyleBackColor = True
        '
        'AccountSelector
        '
        Me.AccountSelector.Enabled = False
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(288, 13)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(232, 21)
        Me.AccountSelector.TabIndex = 12
        '
        'cboClassifications
        '
        Me.cboClassifications.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClassifications.Location = New System.Drawing.Point(3, 66)
        Me.cboClassifications.Name = "cboLP"
        Me.cboClassifications.Size = New System.Drawing.Size(245, 21)
        Me.cboClassifications.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Filter by Classification:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(396, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Filter by Configuration:"
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PtGridDE)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 98)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(763, 333)
        Me.PanelGrid.TabIndex = 3
        '
        'PtGridDE
        '
        Me.PtGridDE.Location = New System.Drawing.Point(8, 6)
        Me.PtGridDE.Name = "PtGridDE"
        Me.PtGridDE.Size = New System.Drawing.Size(150, 64)
        Me.PtGridDE.TabIndex = 1
        Me.PtGridDE.MainView = Me.PtGridView
        Me.PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridView})
        '
        'PtGridView
        '
        Me.PtGridView.GridControl = Me.PtGridDE
        Me.PtGridView.MouseOverColumnFieldName = ""
        Me.PtGridView.MouseOverRowHandle = Global.System.Int32.MinValue
        Me.PtGridView.Name = "PtGridView"
        Me.PtGridView.Resizing = False
        Me.PtGridView.SaveHeaderFont = Nothing
        Me.PtGridView.SaveRowFont = Nothing
        Me.PtGridView.ShowingPopup = False
        '
        'PTFormConfiguration
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(763, 431)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelFilter)
        Me.MinimumSize = New System.Drawing.Size(280, 0)
        Me.Name = "PTFormConfiguration"
        Me.Text = "Configurations"
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip As ProTrader.Controls.PTStylableToolTip
    Friend WithEvents cboClassifications As ProTrader.Controls.PTStylableLookUpEdit
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoViewPer As System.Windows.Forms.RadioButton
    Friend WithEvents rdoViewAll As System.Windows.Forms.RadioButton
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector
    Friend WithEvents btnUpdatePersonView As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cboCategories As ProTrader.Controls.PTStylableLookUpEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
