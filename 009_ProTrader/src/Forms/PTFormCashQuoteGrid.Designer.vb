Namespace Forms

	Partial Class PTFormCashQuoteGrid

		Friend WithEvents PTQuoteGrid As ProTrader.Controls.PTGridDE
		Friend WithEvents PTQuoteGridView As ProTrader.Controls.PTGridDEView

		Private Components As System.ComponentModel.IContainer

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (Components Is Nothing) Then
					Components.Dispose()
				End If
				If Not PTQuoteGrid Is Nothing Then
					If Not PTQuoteGrid.IsDisposed Then 'Sanity check!
						PTQuoteGrid.Dispose()
						PTQuoteGrid = Nothing
					End If
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()
			PTQuoteGrid = New ProTrader.Controls.PTGridDE()
			PTQuoteGridView = New ProTrader.Controls.PTGridDEView()
			CType(PTQuoteGrid, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(PTQuoteGridView, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'PTQuoteGrid
			'
			PTQuoteGrid.AllowColumnAutoSize = True
			PTQuoteGrid.Location = New System.Drawing.Point(12, 29)
			PTQuoteGrid.MainView = PTQuoteGridView
			PTQuoteGrid.Name = "PTQuoteGrid"
			PTQuoteGrid.Size = New System.Drawing.Size(400, 200)
			PTQuoteGrid.TabIndex = 1
			PTQuoteGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTQuoteGridView})
			PTQuoteGrid.Dock = DockStyle.Fill
			'
			'PTQuoteGridView
			'
			PTQuoteGridView.Appearance.BandPanel.Font = New Font("Arial", 8.25!)
			PTQuoteGridView.Appearance.BandPanel.Options.UseFont = True
			PTQuoteGridView.Appearance.HorzLine.BackColor = Color.Black
			PTQuoteGridView.Appearance.HorzLine.Options.UseBackColor = True
			PTQuoteGridView.Appearance.Row.Font = New Font("Arial", 8.25!)
			PTQuoteGridView.Appearance.Row.Options.UseFont = True
			PTQuoteGridView.Appearance.VertLine.BackColor = Color.Black
			PTQuoteGridView.Appearance.VertLine.Options.UseBackColor = True
			PTQuoteGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
			PTQuoteGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
			PTQuoteGridView.GridControl = PTQuoteGrid
			PTQuoteGridView.Name = "PTQuoteGridView"
			PTQuoteGridView.OptionsBehavior.Editable = True
			PTQuoteGridView.OptionsCustomization.AllowFilter = False
			PTQuoteGridView.OptionsCustomization.AllowGroup = False
			PTQuoteGridView.OptionsCustomization.AllowQuickHideColumns = False
			PTQuoteGridView.OptionsCustomization.AllowSort = False
			PTQuoteGridView.OptionsSelection.EnableAppearanceFocusedCell = False
			PTQuoteGridView.OptionsSelection.EnableAppearanceFocusedRow = False
			PTQuoteGridView.OptionsSelection.EnableAppearanceHideSelection = False
			PTQuoteGridView.OptionsSelection.UseIndicatorForSelection = False
			PTQuoteGridView.OptionsView.ShowColumnHeaders = False
			PTQuoteGridView.OptionsView.ShowGroupPanel = False
			PTQuoteGridView.OptionsView.ShowHorzLines = False
			PTQuoteGridView.OptionsView.ShowIndicator = False
			PTQuoteGridView.OptionsView.ShowVertLines = False
			PTQuoteGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
			'
			'PTFormCashQuoteGrid
			'
			AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			ClientSize = New System.Drawing.Size(292, 266)
			Controls.Add(PTQuoteGrid)
			Name = "PTFormCashQuoteGrid"
			CType(PTQuoteGrid, System.ComponentModel.ISupportInitialize).EndInit()
			CType(PTQuoteGridView, System.ComponentModel.ISupportInitialize).EndInit()
			ResumeLayout(False)

		End Sub

	End Class

End Namespace
