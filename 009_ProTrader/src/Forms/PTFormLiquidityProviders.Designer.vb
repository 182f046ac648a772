Namespace Forms
Partial Class PTFormLiquidityProviders
    Inherits ProTrader.Forms.PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler Main.ptApplication.OnLPConfigurationUpdate, AddressOf LiquidityProvider_OnRouteUpdate
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelGrid As ProTrader.Controls.PTXtraPanel
    Friend WithEvents PtGridDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridView As Controls.PTGridDEView
    Friend WithEvents ToolTip As Controls.PTStylableToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        PanelGrid = New Controls.PTXtraPanel()
        PtGridDE = New Controls.PTGridDE(components)
        PtGridView = New Controls.PTGridDEView()
        ToolTip = New Controls.PTStylableToolTip(components)
        PanelGrid.SuspendLayout()
        CType(PtGridDE, ComponentModel.ISupportInitialize).BeginInit()
        CType(PtGridView, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'PanelGrid
        '
        PanelGrid.Controls.Add(PtGridDE)
        PanelGrid.Dock = DockStyle.Fill
        PanelGrid.Location = New Point(0, 0)
        PanelGrid.Name = "PanelGrid"
        PanelGrid.Size = New Size(408, 118)
        PanelGrid.TabIndex = 3
        '
        'PtGridDE
        '
        PtGridDE.AllowColumnAutoSize = False
        PtGridDE.Location = New Point(40, 0)
        PtGridDE.MainView = PtGridView
        PtGridDE.Name = "PtGridDE"
        PtGridDE.Size = New Size(150, 64)
        PtGridDE.TabIndex = 1
        PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {PtGridView})
        '
        'PtGridView
        '
        PtGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        PtGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        PtGridView.GridControl = PtGridDE
        PtGridView.MouseOverColumnFieldName = ""
        PtGridView.MouseOverRowHandle = Integer.MinValue
        PtGridView.Name = "PtGridView"
        PtGridView.Resizing = False
        PtGridView.SaveEmptyBackColor = Nothing
        PtGridView.SaveHeaderFont = Nothing
        PtGridView.SaveRowFont = Nothing
        PtGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        PtGridView.ShowingPopup = False
        PtGridView.VScrollBarChanged = False
        '
        'PTFormLiquidityProviders
        '
        AutoScaleBaseSize = New Size(5, 13)
        ClientSize = New Size(408, 118)
        Controls.Add(PanelGrid)
        Cursor = Cursors.Default
        MinimumSize = New Size(280, 0)
        Name = "PTFormLiquidityProviders"
        Text = "Routes"
        PanelGrid.ResumeLayout(False)
        CType(PtGridDE, ComponentModel.ISupportInitialize).EndInit()
        CType(PtGridView, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)

    End Sub

End Class
End Namespace
