Imports DevExpress.XtraGrid.Views.Base
Imports mssp = ProTrader.Main
Imports PTWorkspace = ProTrader.workspace.PTWorkspace
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid

Namespace Forms
Partial Public Class PTFormAbout
    Inherits ProTrader.Forms.PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not gridReferences Is Nothing Then
                gridReferences.Dispose()
                gridReferences = Nothing
            End If

            If Not mssp.workspace Is Nothing Then
                RemoveHandler mssp.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ButtonOK As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents LabelProduct As System.Windows.Forms.Label
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents LabelCopyright As System.Windows.Forms.Label
    Friend WithEvents LabelReferences As System.Windows.Forms.Label
    Friend WithEvents PTAboutGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents gridReferences As ProTrader.Controls.PTGridDEView
    Friend WithEvents ButtonCopy As DevExpress.XtraEditors.SimpleButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonOK = New DevExpress.XtraEditors.SimpleButton
        Me.LabelProduct = New System.Windows.Forms.Label
        Me.LabelVersion = New System.Windows.Forms.Label
        Me.LabelCopyright = New System.Windows.Forms.Label
        Me.LabelReferences = New System.Windows.Forms.Label
        Me.ButtonCopy = New DevExpress.XtraEditors.SimpleButton
        Me.PTAboutGrid = New ProTrader.Controls.PTGridDE
        Me.gridReferences = New ProTrader.Controls.PTGridDEView
        CType(Me.PTAboutGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridReferences, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonOK.Location = New System.Drawing.Point(376, 272)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(88, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "Button1"
        '
        'LabelProduct
        '
        Me.LabelProduct.Font = New System.Drawing.Font("Verdana", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProduct.ForeColor = System.Drawing.Color.Black
        Me.LabelProduct.Location = New System.Drawing.Point(24, 16)
        Me.LabelProduct.Name = "LabelProduct"
        Me.LabelProduct.Size = New System.Drawing.Size(432, 31)
        Me.LabelProduct.TabIndex = 4
        Me.LabelProduct.Text = "ProTrader 2005"
        Me.LabelProduct.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVersion
        '
        Me.LabelVersion.Location = New System.Drawing.Point(24, 61)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(424, 19)
        Me.LabelVersion.TabIndex = 5
        Me.LabelVersion.Text = "Label1"
        '
        'LabelCopyright
        '
        Me.LabelCopyright.Location = New System.Drawing.Point(24, 93)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(360, 19)
        Me.LabelCopyright.TabIndex = 6
        Me.LabelCopyright.Text = "Label1"
        '
        'LabelReferences
        '
        Me.LabelReferences.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.LabelReferences.Location = New System.Drawing.Point(24, 127)
        Me.LabelReferences.Name = "LabelReferences"
        Me.LabelReferences.Size = New System.Drawing.Size(176, 16)
        Me.LabelReferences.TabIndex = 7
        Me.LabelReferences.Text = "Label1"
        '
        'ButtonCopy
        '
        Me.ButtonCopy.Location = New System.Drawing.Point(376, 151)
        Me.ButtonCopy.Name = "ButtonCopy"
        Me.ButtonCopy.Size = New System.Drawing.Size(88, 23)
        Me.ButtonCopy.TabIndex = 8
        Me.ButtonCopy.Text = "Button1"
        '
        'PTAboutGrid
        '
        Me.PTAboutGrid.Location = New System.Drawing.Point(29, 146)
        Me.PTAboutGrid.MainView = Me.gridReferences
        Me.PTAboutGrid.Name = "PTAboutGrid"
        Me.PTAboutGrid.Size = New System.Drawing.Size(341, 149)
        Me.PTAboutGrid.TabIndex = 9
        Me.PTAboutGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gridReferences})
        '
        'gridReferences
        '
        Me.gridReferences.Appearance.BandPanel.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.gridReferences.Appearance.BandPanel.Options.UseFont = True
        Me.gridReferences.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.gridReferences.Appearance.HorzLine.Options.UseBackColor = True
        Me.gridReferences.Appearance.Row.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.gridReferences.Appearance.Row.Options.UseFont = True
        Me.gridReferences.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.gridReferences.Appearance.VertLine.Options.UseBackColor = True
        Me.gridReferences.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gridReferences.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.gridReferences.GridControl = Me.PTAboutGrid
        Me.gridReferences.Name = "gridReferences"
        Me.gridReferences.OptionsBehavior.Editable = False
        Me.gridReferences.OptionsCustomization.AllowFilter = False
        Me.gridReferences.OptionsCustomization.AllowGroup = False
        Me.gridReferences.OptionsCustomization.AllowQuickHideColumns = False
        Me.gridReferences.OptionsCustomization.AllowSort = False
        Me.gridReferences.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gridReferences.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gridReferences.OptionsSelection.EnableAppearanceHideSelection = False
        Me.gridReferences.OptionsSelection.UseIndicatorForSelection = False
        Me.gridReferences.OptionsView.ShowColumnHeaders = False
        Me.gridReferences.OptionsView.ShowGroupPanel = False
        Me.gridReferences.OptionsView.ShowHorzLines = False
        Me.gridReferences.OptionsView.ShowIndicator = False
        Me.gridReferences.OptionsView.ShowVertLines = False
        Me.gridReferences.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'PTFormAbout
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonOK
        Me.ClientSize = New System.Drawing.Size(482, 312)
        Me.Controls.Add(Me.PTAboutGrid)
        Me.Controls.Add(Me.ButtonCopy)
        Me.Controls.Add(Me.LabelReferences)
        Me.Controls.Add(Me.LabelCopyright)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.LabelProduct)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 328)
        Me.Name = "PTFormAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.PTAboutGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridReferences, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
