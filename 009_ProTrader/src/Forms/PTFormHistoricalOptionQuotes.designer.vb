Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormHistoricalOptionQuotes
    Inherits ProTrader.Forms.PTFormOptionQuotes

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelTop As ProTrader.Controls.PTXtraPanel
    Friend WithEvents ButtonUpdate As DevExpress.XtraEditors.SimpleButton
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DateTimePicker As ProTrader.Controls.PTDateTimePicker
    Friend WithEvents PanelCashAndOptions As ProTrader.Controls.PTXtraPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelCashAndOptions = New ProTrader.Controls.PTXtraPanel
        Me.ButtonUpdate = New DevExpress.XtraEditors.SimpleButton
        Me.PanelTop = New ProTrader.Controls.PTXtraPanel
        Me.DateTimePicker = New ProTrader.Controls.PTDateTimePicker
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelCashAndOptions
        '
        Me.PanelCashAndOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelCashAndOptions.Location = New System.Drawing.Point(256, 8)
        Me.PanelCashAndOptions.Name = "PanelCashAndOptions"
        Me.PanelCashAndOptions.Size = New System.Drawing.Size(136, 32)
        Me.PanelCashAndOptions.TabIndex = 4
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(184, 8)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.TabIndex = 2
        Me.ButtonUpdate.Text = "Button1"
        '
        'PanelTop
        '
        Me.PanelTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelTop.Controls.Add(Me.DateTimePicker)
        Me.PanelTop.Controls.Add(Me.ButtonUpdate)
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(728, 40)
        Me.PanelTop.TabIndex = 5
        '
        'DateTimePicker
        '
        Me.DateTimePicker.Location = New System.Drawing.Point(16, 8)

        Me.DateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker.Name = "DateTimePicker"
        Me.DateTimePicker.Size = New System.Drawing.Size(154, 20)
        Me.DateTimePicker.AllowFutureDates = False
        Me.DateTimePicker.TabIndex = 1
        '
        'PTFormHistoricalOptionQuotes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(728, 246)
        Me.Controls.Add(Me.PanelCashAndOptions)
        Me.Controls.Add(Me.PanelTop)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MinimumSize = New System.Drawing.Size(290, 0)
        Me.Name = "PTFormHistoricalOptionQuotes"
        Me.Text = "his opt quote"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelCashAndOptions, 0)
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
