Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormAlerts
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ContextMenuGrid As Controls.PTContextMenuStrip
    Friend WithEvents MenuItemAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PTFormAlerts))
        Me.ContextMenuGrid = New ProTrader.Controls.PTContextMenuStrip
        Me.MenuItemAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItemDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItemEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.PtGridDE = New ProTrader.Controls.PTGridDE
        Me.PtGridView = New ProTrader.Controls.PTGridDEView
        Me.Panel = New ProTrader.Controls.PTXtraPanel
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuGrid
        '
        Me.ContextMenuGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemAdd, Me.MenuItemDelete, Me.MenuItemEdit})
        '
        'MenuItemAdd
        '
        Me.MenuItemAdd.MergeIndex = 0
        Me.MenuItemAdd.Text = "add"
        '
        'MenuItemDelete
        '
        Me.MenuItemDelete.MergeIndex = 1
        Me.MenuItemDelete.Text = "del"
        '
        'MenuItemEdit
        '
        Me.MenuItemEdit.MergeIndex = 2
        Me.MenuItemEdit.Text = "edit"
        '
        'PtGridDE
        '
        Me.PtGridDE.AllowColumnAutoSize = True
        Me.PtGridDE.Location = New System.Drawing.Point(48, 40)
        Me.PtGridDE.MainView = Me.PtGridView
        Me.PtGridDE.Name = "PtGridDE"
        Me.PtGridDE.Size = New System.Drawing.Size(408, 168)
        Me.PtGridDE.TabIndex = 2
        Me.PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridView})
        '
        'PtGridView
        '
        Me.PtGridView.GridControl = Me.PtGridDE
        Me.PtGridView.MouseOverColumnFieldName = ""
        Me.PtGridView.MouseOverRowHandle = Integer.MinValue
        Me.PtGridView.Name = "PtGridView"
        Me.PtGridView.Resizing = False
        Me.PtGridView.SaveHeaderFont = Nothing
        Me.PtGridView.SaveRowFont = Nothing
        Me.PtGridView.ShowingPopup = False
        '
        'Panel
        '
        Me.Panel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel.Controls.Add(Me.PtGridDE)
        Me.Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel.Location = New System.Drawing.Point(0, 24)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(536, 238)
        Me.Panel.TabIndex = 3
        '
        'PTFormAlerts
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(536, 262)
        Me.Controls.Add(Me.Panel)
        Me.Name = "PTFormAlerts"
        Me.NormalLocation = New System.Drawing.Point(13, 13)
        Me.NormalSize = New System.Drawing.Size(536, 272)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "alerts"
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PtGridDE As Controls.PTGridDE
    Friend WithEvents PtGridView As Controls.PTGridDEView
    Friend WithEvents Panel As ProTrader.Controls.PTXtraPanel
End Class
End Namespace
