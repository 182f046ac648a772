Namespace Forms
Partial Class PTLotSizeEditDialog
    Inherits PTForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
            If ProTrader.Main.Main.workspace IsNot Nothing Then
                RemoveHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SerialNo10Label = New System.Windows.Forms.Label
        Me.Lots10NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo9Label = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New DevExpress.XtraEditors.SimpleButton
        Me.Cancel_Button = New DevExpress.XtraEditors.SimpleButton
        Me.OtherSettingsGroupBox = New System.Windows.Forms.GroupBox
        Me.LotsIncrementNumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.IncerementLabel = New System.Windows.Forms.Label
        Me.Lots9NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo8Label = New System.Windows.Forms.Label
        Me.Lots8NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo7Label = New System.Windows.Forms.Label
        Me.Lots7NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo6Label = New System.Windows.Forms.Label
        Me.ResetButton = New DevExpress.XtraEditors.SimpleButton
        Me.Lots6NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.Lots5NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.LotsGroupBox = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Lots4NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo3Label = New System.Windows.Forms.Label
        Me.Lots3NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo2Label = New System.Windows.Forms.Label
        Me.Lots2NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        Me.SerialNo1Label = New System.Windows.Forms.Label
        Me.Lots1NumericUpDown = New ProTrader.Controls.PTStylableNumericUpDown
        CType(Me.Lots10NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.OtherSettingsGroupBox.SuspendLayout()
        CType(Me.LotsIncrementNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots9NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots8NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots7NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots6NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots5NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LotsGroupBox.SuspendLayout()
        CType(Me.Lots4NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots3NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots2NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lots1NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SerialNo10Label
        '
        Me.SerialNo10Label.AutoSize = True
        Me.SerialNo10Label.Location = New System.Drawing.Point(134, 140)
        Me.SerialNo10Label.Name = "SerialNo10Label"
        Me.SerialNo10Label.Size = New System.Drawing.Size(22, 13)
        Me.SerialNo10Label.TabIndex = 19
        Me.SerialNo10Label.Text = "10:"
        '
        'Lots10NumericUpDown
        '
        Me.Lots10NumericUpDown.Location = New System.Drawing.Point(160, 137)
        Me.Lots10NumericUpDown.Name = "Lots10NumericUpDown"
        Me.Lots10NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots10NumericUpDown.TabIndex = 18
        Me.Lots10NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo9Label
        '
        Me.SerialNo9Label.AutoSize = True
        Me.SerialNo9Label.Location = New System.Drawing.Point(134, 114)
        Me.SerialNo9Label.Name = "SerialNo9Label"
        Me.SerialNo9Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo9Label.TabIndex = 17
        Me.SerialNo9Label.Text = "9:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(402, 200)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'OtherSettingsGroupBox
        '
        Me.OtherSettingsGroupBox.Controls.Add(Me.LotsIncrementNumericUpDown)
        Me.OtherSettingsGroupBox.Controls.Add(Me.IncerementLabel)
        Me.OtherSettingsGroupBox.Location = New System.Drawing.Point(294, 13)
        Me.OtherSettingsGroupBox.Name = "OtherSettingsGroupBox"
        Me.OtherSettingsGroupBox.Size = New System.Drawing.Size(254, 179)
        Me.OtherSettingsGroupBox.TabIndex = 7
        Me.OtherSettingsGroupBox.TabStop = False
        Me.OtherSettingsGroupBox.Text = "Other settings"
        '
        'LotsIncrementNumericUpDown
        '
        Me.LotsIncrementNumericUpDown.Location = New System.Drawing.Point(129, 34)
        Me.LotsIncrementNumericUpDown.Name = "LotsIncrementNumericUpDown"
        Me.LotsIncrementNumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.LotsIncrementNumericUpDown.TabIndex = 3
        Me.LotsIncrementNumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'IncerementLabel
        '
        Me.IncerementLabel.AutoSize = True
        Me.IncerementLabel.Location = New System.Drawing.Point(6, 36)
        Me.IncerementLabel.Name = "IncerementLabel"
        Me.IncerementLabel.Size = New System.Drawing.Size(57, 13)
        Me.IncerementLabel.TabIndex = 2
        Me.IncerementLabel.Text = "Increment:"
        '
        'Lots9NumericUpDown
        '
        Me.Lots9NumericUpDown.Location = New System.Drawing.Point(160, 111)
        Me.Lots9NumericUpDown.Name = "Lots9NumericUpDown"
        Me.Lots9NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots9NumericUpDown.TabIndex = 16
        Me.Lots9NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo8Label
        '
        Me.SerialNo8Label.AutoSize = True
        Me.SerialNo8Label.Location = New System.Drawing.Point(134, 88)
        Me.SerialNo8Label.Name = "SerialNo8Label"
        Me.SerialNo8Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo8Label.TabIndex = 15
        Me.SerialNo8Label.Text = "8:"
        '
        'Lots8NumericUpDown
        '
        Me.Lots8NumericUpDown.Location = New System.Drawing.Point(160, 85)
        Me.Lots8NumericUpDown.Name = "Lots8NumericUpDown"
        Me.Lots8NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots8NumericUpDown.TabIndex = 14
        Me.Lots8NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo7Label
        '
        Me.SerialNo7Label.AutoSize = True
        Me.SerialNo7Label.Location = New System.Drawing.Point(134, 62)
        Me.SerialNo7Label.Name = "SerialNo7Label"
        Me.SerialNo7Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo7Label.TabIndex = 13
        Me.SerialNo7Label.Text = "7:"
        '
        'Lots7NumericUpDown
        '
        Me.Lots7NumericUpDown.Location = New System.Drawing.Point(160, 59)
        Me.Lots7NumericUpDown.Name = "Lots7NumericUpDown"
        Me.Lots7NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots7NumericUpDown.TabIndex = 12
        Me.Lots7NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo6Label
        '
        Me.SerialNo6Label.AutoSize = True
        Me.SerialNo6Label.Location = New System.Drawing.Point(134, 36)
        Me.SerialNo6Label.Name = "SerialNo6Label"
        Me.SerialNo6Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo6Label.TabIndex = 11
        Me.SerialNo6Label.Text = "6:"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(13, 205)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 6
        Me.ResetButton.Text = "Reset"
        '
        'Lots6NumericUpDown
        '
        Me.Lots6NumericUpDown.Location = New System.Drawing.Point(160, 33)
        Me.Lots6NumericUpDown.Name = "Lots6NumericUpDown"
        Me.Lots6NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots6NumericUpDown.TabIndex = 10
        Me.Lots6NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "5:"
        '
        'Lots5NumericUpDown
        '
        Me.Lots5NumericUpDown.Location = New System.Drawing.Point(35, 136)
        Me.Lots5NumericUpDown.Name = "Lots5NumericUpDown"
        Me.Lots5NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots5NumericUpDown.TabIndex = 8
        Me.Lots5NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LotsGroupBox
        '
        Me.LotsGroupBox.Controls.Add(Me.SerialNo10Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots10NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo9Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots9NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo8Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots8NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo7Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots7NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo6Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots6NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.Label4)
        Me.LotsGroupBox.Controls.Add(Me.Lots5NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.Label3)
        Me.LotsGroupBox.Controls.Add(Me.Lots4NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo3Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots3NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo2Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots2NumericUpDown)
        Me.LotsGroupBox.Controls.Add(Me.SerialNo1Label)
        Me.LotsGroupBox.Controls.Add(Me.Lots1NumericUpDown)
        Me.LotsGroupBox.Location = New System.Drawing.Point(13, 13)
        Me.LotsGroupBox.Name = "LotsGroupBox"
        Me.LotsGroupBox.Size = New System.Drawing.Size(274, 179)
        Me.LotsGroupBox.TabIndex = 5
        Me.LotsGroupBox.TabStop = False
        Me.LotsGroupBox.Text = "Lots"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "4:"
        '
        'Lots4NumericUpDown
        '
        Me.Lots4NumericUpDown.Location = New System.Drawing.Point(35, 110)
        Me.Lots4NumericUpDown.Name = "Lots4NumericUpDown"
        Me.Lots4NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots4NumericUpDown.TabIndex = 6
        Me.Lots4NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo3Label
        '
        Me.SerialNo3Label.AutoSize = True
        Me.SerialNo3Label.Location = New System.Drawing.Point(9, 87)
        Me.SerialNo3Label.Name = "SerialNo3Label"
        Me.SerialNo3Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo3Label.TabIndex = 5
        Me.SerialNo3Label.Text = "3:"
        '
        'Lots3NumericUpDown
        '
        Me.Lots3NumericUpDown.Location = New System.Drawing.Point(35, 84)
        Me.Lots3NumericUpDown.Name = "Lots3NumericUpDown"
        Me.Lots3NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots3NumericUpDown.TabIndex = 4
        Me.Lots3NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo2Label
        '
        Me.SerialNo2Label.AutoSize = True
        Me.SerialNo2Label.Location = New System.Drawing.Point(9, 61)
        Me.SerialNo2Label.Name = "SerialNo2Label"
        Me.SerialNo2Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo2Label.TabIndex = 3
        Me.SerialNo2Label.Text = "2:"
        '
        'Lots2NumericUpDown
        '
        Me.Lots2NumericUpDown.Location = New System.Drawing.Point(35, 58)
        Me.Lots2NumericUpDown.Name = "Lots2NumericUpDown"
        Me.Lots2NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots2NumericUpDown.TabIndex = 2
        Me.Lots2NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SerialNo1Label
        '
        Me.SerialNo1Label.AutoSize = True
        Me.SerialNo1Label.Location = New System.Drawing.Point(9, 35)
        Me.SerialNo1Label.Name = "SerialNo1Label"
        Me.SerialNo1Label.Size = New System.Drawing.Size(16, 13)
        Me.SerialNo1Label.TabIndex = 1
        Me.SerialNo1Label.Text = "1:"
        '
        'Lots1NumericUpDown
        '
        Me.Lots1NumericUpDown.Location = New System.Drawing.Point(35, 32)
        Me.Lots1NumericUpDown.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.Lots1NumericUpDown.Name = "Lots1NumericUpDown"
        Me.Lots1NumericUpDown.Size = New System.Drawing.Size(85, 20)
        Me.Lots1NumericUpDown.TabIndex = 0
        Me.Lots1NumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PTLotSizeEditDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(561, 242)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.OtherSettingsGroupBox)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.LotsGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTLotSizeEditDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lot Size Edit Dialog"
        CType(Me.Lots10NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.OtherSettingsGroupBox.ResumeLayout(False)
        Me.OtherSettingsGroupBox.PerformLayout()
        CType(Me.LotsIncrementNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots9NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots8NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots7NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots6NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots5NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LotsGroupBox.ResumeLayout(False)
        Me.LotsGroupBox.PerformLayout()
        CType(Me.Lots4NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots3NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots2NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lots1NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SerialNo10Label As System.Windows.Forms.Label
    Friend WithEvents Lots10NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo9Label As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Cancel_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OtherSettingsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LotsIncrementNumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents IncerementLabel As System.Windows.Forms.Label
    Friend WithEvents Lots9NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo8Label As System.Windows.Forms.Label
    Friend WithEvents Lots8NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo7Label As System.Windows.Forms.Label
    Friend WithEvents Lots7NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo6Label As System.Windows.Forms.Label
    Friend WithEvents ResetButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Lots6NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Lots5NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents LotsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Lots4NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo3Label As System.Windows.Forms.Label
    Friend WithEvents Lots3NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo2Label As System.Windows.Forms.Label
    Friend WithEvents Lots2NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
    Friend WithEvents SerialNo1Label As System.Windows.Forms.Label
    Friend WithEvents Lots1NumericUpDown As ProTrader.Controls.PTStylableNumericUpDown
End Class
End Namespace
