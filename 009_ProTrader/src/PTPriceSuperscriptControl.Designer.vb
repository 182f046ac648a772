Partial Class PTPriceSuperscriptControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblSuperscript As System.Windows.Forms.Label
    Friend WithEvents lblPip As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPip = New System.Windows.Forms.Label()
        Me.lblSuperscript = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblPip
        '
        Me.lblPip.BackColor = System.Drawing.Color.Transparent
        Me.lblPip.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPip.Location = New System.Drawing.Point(-4, 3)
        Me.lblPip.Name = "lblPip"
        Me.lblPip.Size = New System.Drawing.Size(41, 34)
        Me.lblPip.TabIndex = 6
        Me.lblPip.Text = "99"
        Me.lblPip.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSuperscript
        '
        Me.lblSuperscript.BackColor = System.Drawing.Color.Transparent
        Me.lblSuperscript.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSuperscript.ForeColor = System.Drawing.Color.Black
        Me.lblSuperscript.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSuperscript.Location = New System.Drawing.Point(35, 3)
        Me.lblSuperscript.Name = "lblSuperscript"
        Me.lblSuperscript.Size = New System.Drawing.Size(23, 31)
        Me.lblSuperscript.TabIndex = 7
        Me.lblSuperscript.Text = "8"
        '
        'PTPriceSuperscriptControl
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.lblSuperscript)
        Me.Controls.Add(Me.lblPip)
        Me.Name = "PTPriceSuperscriptControl"
        Me.Size = New System.Drawing.Size(60, 40)
        Me.ResumeLayout(False)

    End Sub

End Class
