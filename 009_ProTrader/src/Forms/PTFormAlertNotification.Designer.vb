Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormAlertNotification
    Inherits ProTrader.Forms.PTForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LabelLine1 As System.Windows.Forms.Label
    Friend WithEvents LabelLine2 As System.Windows.Forms.Label
    Friend WithEvents ButtonOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonDismiss As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonReset As DevExpress.XtraEditors.SimpleButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelLine1 = New System.Windows.Forms.Label
        Me.LabelLine2 = New System.Windows.Forms.Label
        Me.ButtonOpen = New DevExpress.XtraEditors.SimpleButton
        Me.ButtonDismiss = New DevExpress.XtraEditors.SimpleButton
        Me.ButtonReset = New DevExpress.XtraEditors.SimpleButton
        Me.SuspendLayout()
        '
        'LabelLine1
        '
        Me.LabelLine1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLine1.ForeColor = System.Drawing.Color.Red
        Me.LabelLine1.Location = New System.Drawing.Point(16, 16)
        Me.LabelLine1.Name = "LabelLine1"
        Me.LabelLine1.Size = New System.Drawing.Size(328, 48)
        Me.LabelLine1.TabIndex = 0
        Me.LabelLine1.Text = "Label1"
        Me.LabelLine1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelLine2
        '
        Me.LabelLine2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLine2.ForeColor = System.Drawing.Color.Red
        Me.LabelLine2.Location = New System.Drawing.Point(16, 72)
        Me.LabelLine2.Name = "LabelLine2"
        Me.LabelLine2.Size = New System.Drawing.Size(328, 48)
        Me.LabelLine2.TabIndex = 1
        Me.LabelLine2.Text = "Label2"
        Me.LabelLine2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Location = New System.Drawing.Point(8, 136)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.Size = New System.Drawing.Size(88, 23)
        Me.ButtonOpen.TabIndex = 2
        Me.ButtonOpen.Text = "Button1"
        '
        'ButtonDismiss
        '
        Me.ButtonDismiss.Location = New System.Drawing.Point(112, 136)
        Me.ButtonDismiss.Name = "ButtonDismiss"
        Me.ButtonDismiss.Size = New System.Drawing.Size(88, 23)
        Me.ButtonDismiss.TabIndex = 3
        Me.ButtonDismiss.Text = "Button2"
        '
        'ButtonReset
        '
        Me.ButtonReset.Location = New System.Drawing.Point(216, 136)
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.Size = New System.Drawing.Size(88, 23)
        Me.ButtonReset.TabIndex = 4
        Me.ButtonReset.Text = "Button3"
        '
        'PTFormAlertNotification
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 174)
        Me.Controls.Add(Me.ButtonReset)
        Me.Controls.Add(Me.ButtonDismiss)
        Me.Controls.Add(Me.ButtonOpen)
        Me.Controls.Add(Me.LabelLine2)
        Me.Controls.Add(Me.LabelLine1)
        Me.Name = "PTFormAlertNotification"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "alert"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
