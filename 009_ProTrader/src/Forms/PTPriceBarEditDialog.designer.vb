Namespace Forms
Partial Class PTPriceBarEditDialog
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If ProTrader.Main.Main.workspace IsNot Nothing Then
                RemoveHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents PriceBarNumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PriceBarNumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton
        CType(Me.PriceBarNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PriceBarNumericUpDown
        '
        Me.PriceBarNumericUpDown.Location = New System.Drawing.Point(49, 21)
        Me.PriceBarNumericUpDown.Name = "PriceBarNumericUpDown"
        Me.PriceBarNumericUpDown.Size = New System.Drawing.Size(75, 20)
        Me.PriceBarNumericUpDown.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(49, 60)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "Ok"
        '
        'PTPriceBarEditDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(179, 105)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.PriceBarNumericUpDown)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTPriceBarEditDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Bars"
        CType(Me.PriceBarNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
