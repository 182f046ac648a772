Imports ProTrader.Controls

Namespace Forms
Partial Class PTFormOrderResult

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If components IsNot Nothing Then
            components.Dispose()
         End If

         If (Main.workspace IsNot Nothing) Then RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
      End If
      MyBase.Dispose(disposing)
   End Sub

   Private components As System.ComponentModel.IContainer

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormOrderResult))
      Me.Panel1 = New PTXtraPanel()
      Me.cboLots = New PTStylableLookUpEdit()
      Me.lblLots = New System.Windows.Forms.Label()
      Me.btnDismiss = New DevExpress.XtraEditors.SimpleButton()
      Me.btnPlaceOrder = New DevExpress.XtraEditors.SimpleButton()
      Me.WaitingControl1 = New EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl()
      Me.ButtonOK = New DevExpress.XtraEditors.SimpleButton()
      Me.Panel3 = New PTXtraPanel()
      Me.PTOrderResultGrid = New ProTrader.Controls.PTGridDE()
      Me.PTOrderResultGridView = New ProTrader.Controls.PTGridDEView()
      Me.Panel1.SuspendLayout()
      Me.Panel3.SuspendLayout()
      CType(Me.PTOrderResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.PTOrderResultGridView, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'Panel1
      '
      Me.Panel1.Controls.Add(Me.cboLots)
      Me.Panel1.Controls.Add(Me.lblLots)
      Me.Panel1.Controls.Add(Me.btnDismiss)
      Me.Panel1.Controls.Add(Me.btnPlaceOrder)
      Me.Panel1.Controls.Add(Me.WaitingControl1)
      Me.Panel1.Controls.Add(Me.ButtonOK)
      Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.Panel1.Location = New System.Drawing.Point(0, 149)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(911, 44)
      Me.Panel1.TabIndex = 2
      '
      'cboLots
      '
      Me.cboLots.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.cboLots.Location = New System.Drawing.Point(403, 10)
      Me.cboLots.Name = "cboLots"
      Me.cboLots.Size = New System.Drawing.Size(88, 21)
      Me.cboLots.TabIndex = 5
      '
      'lblLots
      '
      Me.lblLots.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.lblLots.AutoSize = True
      Me.lblLots.Location = New System.Drawing.Point(308, 13)
      Me.lblLots.Name = "lblLots"
      Me.lblLots.Size = New System.Drawing.Size(39, 13)
      Me.lblLots.TabIndex = 4
      Me.lblLots.Text = "Label1"
      '
      'btnDismiss
      '
      Me.btnDismiss.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnDismiss.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnDismiss.Location = New System.Drawing.Point(107, 9)
      Me.btnDismiss.Name = "btnDismiss"
      Me.btnDismiss.Size = New System.Drawing.Size(88, 23)
      Me.btnDismiss.TabIndex = 3
      Me.btnDismiss.Text = "Button2"
      '
      'btnPlaceOrder
      '
      Me.btnPlaceOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnPlaceOrder.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnPlaceOrder.Location = New System.Drawing.Point(13, 9)
      Me.btnPlaceOrder.Name = "btnPlaceOrder"
      Me.btnPlaceOrder.Size = New System.Drawing.Size(88, 23)
      Me.btnPlaceOrder.TabIndex = 2
      Me.btnPlaceOrder.Text = "Button1"
      '
      'WaitingControl1
      '
      Me.WaitingControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.WaitingControl1.Location = New System.Drawing.Point(109, 12)
      Me.WaitingControl1.Name = "WaitingControl1"
      Me.WaitingControl1.OwningForm = "PTForm"
      Me.WaitingControl1.refreshRate = 300
      Me.WaitingControl1.Size = New System.Drawing.Size(16, 16)
      Me.WaitingControl1.TabIndex = 1
      '
      'ButtonOK
      '
      Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.ButtonOK.Location = New System.Drawing.Point(14, 8)
      Me.ButtonOK.Name = "ButtonOK"
      Me.ButtonOK.Size = New System.Drawing.Size(88, 23)
      Me.ButtonOK.TabIndex = 0
      Me.ButtonOK.Text = "Button1"
      '
      'Panel3
      '
      Me.Panel3.Controls.Add(Me.PTOrderResultGrid)
      Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
      Me.Panel3.Location = New System.Drawing.Point(0, 0)
      Me.Panel3.Name = "Panel3"
      Me.Panel3.Size = New System.Drawing.Size(911, 149)
      Me.Panel3.TabIndex = 3
      '
      'PTOrderResultGrid
      '
      Me.PTOrderResultGrid.Location = New System.Drawing.Point(35, 12)
      Me.PTOrderResultGrid.MainView = Me.PTOrderResultGridView
      Me.PTOrderResultGrid.Name = "PTOrderResultGrid"
      Me.PTOrderResultGrid.Size = New System.Drawing.Size(292, 51)
      Me.PTOrderResultGrid.TabIndex = 0
      Me.PTOrderResultGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTOrderResultGridView})
      '
      'PTOrderResultGridView
      '
      Me.PTOrderResultGridView.Appearance.BandPanel.Options.UseFont = True
      Me.PTOrderResultGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
      Me.PTOrderResultGridView.Appearance.HorzLine.Options.UseBackColor = True
      Me.PTOrderResultGridView.Appearance.Row.Options.UseFont = True
      Me.PTOrderResultGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
      Me.PTOrderResultGridView.Appearance.VertLine.Options.UseBackColor = True
      Me.PTOrderResultGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
      Me.PTOrderResultGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
      Me.PTOrderResultGridView.GridControl = Me.PTOrderResultGrid
      Me.PTOrderResultGridView.Name = "PTOrderResultGridView"
      Me.PTOrderResultGridView.OptionsCustomization.AllowFilter = False
      Me.PTOrderResultGridView.OptionsCustomization.AllowGroup = False
      Me.PTOrderResultGridView.OptionsCustomization.AllowQuickHideColumns = False
      Me.PTOrderResultGridView.OptionsCustomization.AllowSort = False
      Me.PTOrderResultGridView.OptionsSelection.EnableAppearanceFocusedCell = False
      Me.PTOrderResultGridView.OptionsSelection.EnableAppearanceFocusedRow = False
      Me.PTOrderResultGridView.OptionsSelection.EnableAppearanceHideSelection = False
      Me.PTOrderResultGridView.OptionsSelection.UseIndicatorForSelection = False
      Me.PTOrderResultGridView.OptionsView.ShowColumnHeaders = False
      Me.PTOrderResultGridView.OptionsView.ShowGroupPanel = False
      Me.PTOrderResultGridView.OptionsView.ShowHorzLines = False
      Me.PTOrderResultGridView.OptionsView.ShowIndicator = False
      Me.PTOrderResultGridView.OptionsView.ShowVertLines = False
      Me.PTOrderResultGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
      '
      'PTFormOrderResult
      '
      Me.AcceptButton = Me.ButtonOK
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.CancelButton = Me.ButtonOK
      Me.ClientSize = New System.Drawing.Size(911, 193)
      Me.Controls.Add(Me.Panel3)
      Me.Controls.Add(Me.Panel1)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "PTFormOrderResult"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "PTFormOrderResult"
      Me.Panel1.ResumeLayout(False)
      Me.Panel1.PerformLayout()
      Me.Panel3.ResumeLayout(False)
      CType(Me.PTOrderResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.PTOrderResultGridView, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

   End Sub

   Friend WithEvents Panel1 As PTXtraPanel
   Friend WithEvents ButtonOK As DevExpress.XtraEditors.SimpleButton
   Friend WithEvents WaitingControl1 As EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl
   Friend WithEvents Panel3 As PTXtraPanel
   Friend WithEvents PTOrderResultGrid As PTGridDE
   Friend WithEvents PTOrderResultGridView As PTGridDEView
   Friend WithEvents btnDismiss As DevExpress.XtraEditors.SimpleButton
   Friend WithEvents btnPlaceOrder As DevExpress.XtraEditors.SimpleButton
   Friend WithEvents cboLots As PTStylableLookUpEdit
   Friend WithEvents lblLots As System.Windows.Forms.Label

End Class
End Namespace
