Imports BridgeTraderInterfaces
Imports PTStrings.PTStringsFactory
Imports PTStrings
Imports PTPresentation
Imports PTModels
Imports ProTrader.Config
Imports ProTrader.Controls
Imports PTTypes
Imports System.Drawing
Imports ProTrader.Base
Imports fxbaux = FxBPrices.FxBAux

Namespace Forms

Partial Public Class PTFormOrder
    Inherits ProTrader.Forms.PTFormPrices
    Implements ProTrader.Base.IOrderForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip = New ProTrader.Controls.PTStylableToolTip(Me.components)
        Me.PanelAccount = New ProTrader.Controls.PTXtraPanel
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector
        Me.TextBoxCommission = New ProTrader.Controls.PTStylableTextBox
        Me.CheckBoxCommission = New System.Windows.Forms.CheckBox
        Me.LabelAcc = New System.Windows.Forms.Label
        Me.PanelParamAndButtons = New ProTrader.Controls.PTXtraPanel
        Me.PanelParam = New ProTrader.Controls.PTXtraPanel
        Me.LabelCommissionSell = New System.Windows.Forms.Label
        Me.LabelCommissionBuy = New System.Windows.Forms.Label
        Me.ButtonDismiss = New DevExpress.XtraEditors.SimpleButton
        Me.ButtonSell = New DevExpress.XtraEditors.SimpleButton
        Me.ButtonBuy = New DevExpress.XtraEditors.SimpleButton
        Me.GroupBoxType = New System.Windows.Forms.GroupBox
        Me.cboOrderTypeContLimitExt = New ProTrader.Controls.PTStylableLookUpEdit
        Me.NumericUpDownContLimit = New ProTrader.Controls.PTStylableNumericUpDown
        Me.cboOrderTypeContStopExt = New ProTrader.Controls.PTStylableLookUpEdit
        Me.NumericUpDownContStop = New ProTrader.Controls.PTStylableNumericUpDown
        Me.lblOneCancelsOther = New System.Windows.Forms.Label
        Me.CheckBoxContingentLimit = New System.Windows.Forms.CheckBox
        Me.CheckBoxContingentStop = New System.Windows.Forms.CheckBox
        Me.CheckBoxContingent = New System.Windows.Forms.CheckBox
        Me.cboOrderTypeExt = New ProTrader.Controls.PTStylableLookUpEdit
        Me.NumericUpDownLimit = New ProTrader.Controls.PTStylableNumericUpDown
        Me.LabelAt = New System.Windows.Forms.Label
        Me.cboOrderType = New ProTrader.Controls.PTStylableLookUpEdit
        Me.GroupBoxSize = New System.Windows.Forms.GroupBox
        Me.RadioButtonHundred = New System.Windows.Forms.RadioButton
        Me.RadioButtonTen = New System.Windows.Forms.RadioButton
        Me.RadioButtonOne = New System.Windows.Forms.RadioButton
        Me.NumericUpDownSize = New ProTrader.Controls.PTStylableNumericUpDown
        Me.GroupBoxOption = New System.Windows.Forms.GroupBox
        Me.NumericUpDownStrike = New ProTrader.Controls.PTStylableNumericUpDown
        Me.cboTenor = New ProTrader.Controls.PTStylableLookUpEdit
        Me.LabelStrike = New System.Windows.Forms.Label
        Me.LabelTenor = New System.Windows.Forms.Label
        Me.RadioButtonPut = New System.Windows.Forms.RadioButton
        Me.RadioButtonCall = New System.Windows.Forms.RadioButton
        Me.GroupBoxCash = New System.Windows.Forms.GroupBox
        Me.RadioButtonCash = New System.Windows.Forms.RadioButton
        Me.GroupBoxProduct = New System.Windows.Forms.GroupBox
        Me.cboProduct = New ProTrader.Controls.PTStylableLookUpEdit
        Me.LabelStatus = New System.Windows.Forms.Label
        Me.PanelAccount.SuspendLayout()
        Me.PanelParamAndButtons.SuspendLayout()
        Me.PanelParam.SuspendLayout()
        Me.GroupBoxType.SuspendLayout()
        CType(Me.NumericUpDownContLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownContStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxSize.SuspendLayout()
        CType(Me.NumericUpDownSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxOption.SuspendLayout()
        CType(Me.NumericUpDownStrike, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCash.SuspendLayout()
        Me.GroupBoxProduct.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.ShowAlways = True
        '
        'PanelAccount
        '
        Me.PanelAccount.BackColor = System.Drawing.SystemColors.Control
        Me.PanelAccount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelAccount.Controls.Add(Me.AccountSelector)
        Me.PanelAccount.Controls.Add(Me.TextBoxCommission)
        Me.PanelAccount.Controls.Add(Me.CheckBoxCommission)
        Me.PanelAccount.Controls.Add(Me.LabelAcc)
        Me.PanelAccount.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelAccount.Location = New System.Drawing.Point(0, 0)
        Me.PanelAccount.Name = "PanelAccount"
        Me.PanelAccount.Size = New System.Drawing.Size(394, 64)
        Me.PanelAccount.TabIndex = 14
        '
        'AccountSelector
        '
        Me.AccountSelector.Location = New System.Drawing.Point(95, 7)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 21)
        Me.AccountSelector.TabIndex = ControlVerticalMargin
        '
        'TextBoxCommission
        '
        Me.TextBoxCommission.Location = New System.Drawing.Point(120, 32)
        Me.TextBoxCommission.Name = "TextBoxCommission"
        Me.TextBoxCommission.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxCommission.TabIndex = 3
        Me.TextBoxCommission.Text = "TextBox1"
        '
        'CheckBoxCommission
        '
        Me.CheckBoxCommission.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBoxCommission.Location = New System.Drawing.Point(13, 32)
        Me.CheckBoxCommission.Name = "CheckBoxCommission"
        Me.CheckBoxCommission.Size = New System.Drawing.Size(96, 26)
        Me.CheckBoxCommission.TabIndex = 2
        Me.CheckBoxCommission.Text = "Commision override"
        '
        'LabelAcc
        '
        Me.LabelAcc.Location = New System.Drawing.Point(13, 7)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(67, 20)
        Me.LabelAcc.TabIndex = 0
        Me.LabelAcc.Text = "Label1"
        Me.LabelAcc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelParamAndButtons
        '
        Me.PanelParamAndButtons.Controls.Add(Me.PanelParam)
        Me.PanelParamAndButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelParamAndButtons.Location = New System.Drawing.Point(0, 64)
        Me.PanelParamAndButtons.Name = "PanelParamAndButtons"
        Me.PanelParamAndButtons.Size = New System.Drawing.Size(394, 374)
        Me.PanelParamAndButtons.TabIndex = 16
        '
        'PanelParam
        '
        Me.PanelParam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelParam.Controls.Add(Me.LabelCommissionSell)
        Me.PanelParam.Controls.Add(Me.LabelCommissionBuy)
        Me.PanelParam.Controls.Add(Me.ButtonDismiss)
        Me.PanelParam.Controls.Add(Me.ButtonSell)
        Me.PanelParam.Controls.Add(Me.ButtonBuy)
        Me.PanelParam.Controls.Add(Me.GroupBoxType)
        Me.PanelParam.Controls.Add(Me.GroupBoxSize)
        Me.PanelParam.Controls.Add(Me.GroupBoxOption)
        Me.PanelParam.Controls.Add(Me.GroupBoxCash)
        Me.PanelParam.Controls.Add(Me.GroupBoxProduct)
        Me.PanelParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelParam.Location = New System.Drawing.Point(0, 0)
        Me.PanelParam.Name = "PanelParam"
        Me.PanelParam.Size = New System.Drawing.Size(394, 374)
        Me.PanelParam.TabIndex = 17
        '
        'LabelCommissionSell
        '
        Me.LabelCommissionSell.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelCommissionSell.Location = New System.Drawing.Point(13, 320)
        Me.LabelCommissionSell.Name = "LabelCommissionSell"
        Me.LabelCommissionSell.Size = New System.Drawing.Size(123, 23)
        Me.LabelCommissionSell.TabIndex = 50
        Me.LabelCommissionSell.Text = "Label2"
        Me.LabelCommissionSell.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelCommissionBuy
        '
        Me.LabelCommissionBuy.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelCommissionBuy.Location = New System.Drawing.Point(152, 320)
        Me.LabelCommissionBuy.Name = "LabelCommissionBuy"
        Me.LabelCommissionBuy.Size = New System.Drawing.Size(123, 23)
        Me.LabelCommissionBuy.TabIndex = 49
        Me.LabelCommissionBuy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonDismiss
        '
        Me.ButtonDismiss.Location = New System.Drawing.Point(302, 280)
        Me.ButtonDismiss.Name = "ButtonDismiss"
        Me.ButtonDismiss.Size = New System.Drawing.Size(75, 36)
        Me.ButtonDismiss.TabIndex = 17
        Me.ButtonDismiss.Text = "dim"
        '
        'ButtonSell
        '
        Me.ButtonSell.Location = New System.Drawing.Point(13, 280)
        Me.ButtonSell.Name = "ButtonSell"
        Me.ButtonSell.Size = New System.Drawing.Size(123, 36)
        Me.ButtonSell.TabIndex = 16
        Me.ButtonSell.Text = "Button2"
        '
        'ButtonBuy
        '
        Me.ButtonBuy.Location = New System.Drawing.Point(152, 280)
        Me.ButtonBuy.Name = "ButtonBuy"
        Me.ButtonBuy.Size = New System.Drawing.Size(123, 36)
        Me.ButtonBuy.TabIndex = 15
        Me.ButtonBuy.Text = "Button1"
        '
        'GroupBoxType
        '
        Me.GroupBoxType.Controls.Add(Me.cboOrderTypeContLimitExt)
        Me.GroupBoxType.Controls.Add(Me.NumericUpDownContLimit)
        Me.GroupBoxType.Controls.Add(Me.cboOrderTypeContStopExt)
        Me.GroupBoxType.Controls.Add(Me.NumericUpDownContStop)
        Me.GroupBoxType.Controls.Add(Me.lblOneCancelsOther)
        Me.GroupBoxType.Controls.Add(Me.CheckBoxContingentLimit)
        Me.GroupBoxType.Controls.Add(Me.CheckBoxContingentStop)
        Me.GroupBoxType.Controls.Add(Me.CheckBoxContingent)
        Me.GroupBoxType.Controls.Add(Me.cboOrderTypeExt)
        Me.GroupBoxType.Controls.Add(Me.NumericUpDownLimit)
        Me.GroupBoxType.Controls.Add(Me.LabelAt)
        Me.GroupBoxType.Controls.Add(Me.cboOrderType)
        Me.GroupBoxType.Location = New System.Drawing.Point(13, 104)
        Me.GroupBoxType.Name = "GroupBoxType"
        Me.GroupBoxType.Size = New System.Drawing.Size(364, 170)
        Me.GroupBoxType.TabIndex = 48
        Me.GroupBoxType.TabStop = False
        Me.GroupBoxType.Text = "GroupBox1"
        '
        'cboOrderTypeContLimitExt
        '
        Me.cboOrderTypeContLimitExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrderTypeContLimitExt.Location = New System.Drawing.Point(287, 112)
        Me.cboOrderTypeContLimitExt.Name = "cboOrderTypeContLimitExt"
        Me.cboOrderTypeContLimitExt.Size = New System.Drawing.Size(70, 21)
        Me.cboOrderTypeContLimitExt.TabIndex = 51
        Me.cboOrderTypeContLimitExt.Text = "ComboBox1"
        '
        'NumericUpDownContLimit
        '
        Me.NumericUpDownContLimit.Location = New System.Drawing.Point(208, 112)
        Me.NumericUpDownContLimit.Name = "NumericUpDownContLimit"
        Me.NumericUpDownContLimit.Size = New System.Drawing.Size(72, 20)
        Me.NumericUpDownContLimit.TabIndex = 52
        '
        'cboOrderTypeContStopExt
        '
        Me.cboOrderTypeContStopExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrderTypeContStopExt.Location = New System.Drawing.Point(287, 80)
        Me.cboOrderTypeContStopExt.Name = "cboOrderTypeContStopExt"
        Me.cboOrderTypeContStopExt.Size = New System.Drawing.Size(70, 21)
        Me.cboOrderTypeContStopExt.TabIndex = 49
        Me.cboOrderTypeContStopExt.Text = "ComboBox1"
        '
        'NumericUpDownContStop
        '
        Me.NumericUpDownContStop.Location = New System.Drawing.Point(208, 80)
        Me.NumericUpDownContStop.Name = "NumericUpDownContStop"
        Me.NumericUpDownContStop.Size = New System.Drawing.Size(72, 20)
        Me.NumericUpDownContStop.TabIndex = 50
        '
        'lblOneCancelsOther
        '
        Me.lblOneCancelsOther.Location = New System.Drawing.Point(8, 144)
        Me.lblOneCancelsOther.Name = "lblOneCancelsOther"
        Me.lblOneCancelsOther.Size = New System.Drawing.Size(344, 23)
        Me.lblOneCancelsOther.TabIndex = 48
        Me.lblOneCancelsOther.Text = "* One-Cancels-Other"
        '
        'CheckBoxContingentLimit
        '
        Me.CheckBoxContingentLimit.Location = New System.Drawing.Point(ControlVerticalMargin, 112)
        Me.CheckBoxContingentLimit.Name = "CheckBoxContingentLimit"
        Me.CheckBoxContingentLimit.Size = New System.Drawing.Size(190, 24)
        Me.CheckBoxContingentLimit.TabIndex = 47
        Me.CheckBoxContingentLimit.Text = "Contingent LIMIT* Requested @"
        Me.CheckBoxContingentLimit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CheckBoxContingentStop
        '
        Me.CheckBoxContingentStop.Location = New System.Drawing.Point(ControlVerticalMargin, 80)
        Me.CheckBoxContingentStop.Name = "CheckBoxContingentStop"
        Me.CheckBoxContingentStop.Size = New System.Drawing.Size(190, 24)
        Me.CheckBoxContingentStop.TabIndex = 46
        Me.CheckBoxContingentStop.Text = "Contingent STOP* Requested @"
        Me.CheckBoxContingentStop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CheckBoxContingent
        '
        Me.CheckBoxContingent.Location = New System.Drawing.Point(ControlVerticalMargin, 48)
        Me.CheckBoxContingent.Name = "CheckBoxContingent"
        Me.CheckBoxContingent.Size = New System.Drawing.Size(344, 24)
        Me.CheckBoxContingent.TabIndex = 45
        Me.CheckBoxContingent.Text = "Place a contingent order if this order is filled"
        '
        'cboOrderTypeExt
        '
        Me.cboOrderTypeExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrderTypeExt.Location = New System.Drawing.Point(287, 16)
        Me.cboOrderTypeExt.Name = "cboOrderTypeExt"
        Me.cboOrderTypeExt.Size = New System.Drawing.Size(70, 21)
        Me.cboOrderTypeExt.TabIndex = 13
        Me.cboOrderTypeExt.Text = "ComboBox1"
        '
        'NumericUpDownLimit
        '
        Me.NumericUpDownLimit.Location = New System.Drawing.Point(208, 16)
        Me.NumericUpDownLimit.Name = "NumericUpDownLimit"
        Me.NumericUpDownLimit.Size = New System.Drawing.Size(72, 20)
        Me.NumericUpDownLimit.TabIndex = 14
        '
        'LabelAt
        '
        Me.LabelAt.Location = New System.Drawing.Point(104, 16)
        Me.LabelAt.Name = "LabelAt"
        Me.LabelAt.Size = New System.Drawing.Size(96, 23)
        Me.LabelAt.TabIndex = 44
        Me.LabelAt.Text = "Label5"
        Me.LabelAt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOrderType
        '
        Me.cboOrderType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrderType.Location = New System.Drawing.Point(8, 16)
        Me.cboOrderType.Name = "cboOrderType"
        Me.cboOrderType.Size = New System.Drawing.Size(88, 21)
        Me.cboOrderType.TabIndex = 12
        Me.cboOrderType.Text = "ComboBox1"
        '
        'GroupBoxSize
        '
        Me.GroupBoxSize.Controls.Add(Me.RadioButtonHundred)
        Me.GroupBoxSize.Controls.Add(Me.RadioButtonTen)
        Me.GroupBoxSize.Controls.Add(Me.RadioButtonOne)
        Me.GroupBoxSize.Controls.Add(Me.NumericUpDownSize)
        Me.GroupBoxSize.Location = New System.Drawing.Point(13, 60)
        Me.GroupBoxSize.Name = "GroupBoxSize"
        Me.GroupBoxSize.Size = New System.Drawing.Size(195, 43)
        Me.GroupBoxSize.TabIndex = 47
        Me.GroupBoxSize.TabStop = False
        Me.GroupBoxSize.Text = "GroupBox1"
        '
        'RadioButtonHundred
        '
        Me.RadioButtonHundred.Location = New System.Drawing.Point(144, 12)
        Me.RadioButtonHundred.Name = "RadioButtonHundred"
        Me.RadioButtonHundred.Size = New System.Drawing.Size(41, 24)
        Me.RadioButtonHundred.TabIndex = 11
        Me.RadioButtonHundred.TabStop = True
        Me.RadioButtonHundred.Text = "100"
        '
        'RadioButtonTen
        '
        Me.RadioButtonTen.Location = New System.Drawing.Point(102, 12)
        Me.RadioButtonTen.Name = "RadioButtonTen"
        Me.RadioButtonTen.Size = New System.Drawing.Size(35, 24)
        Me.RadioButtonTen.TabIndex = ControlVerticalMargin
        Me.RadioButtonTen.TabStop = True
        Me.RadioButtonTen.Text = "10"
        '
        'RadioButtonOne
        '
        Me.RadioButtonOne.Location = New System.Drawing.Point(64, 12)
        Me.RadioButtonOne.Name = "RadioButtonOne"
        Me.RadioButtonOne.Size = New System.Drawing.Size(28, 24)
        Me.RadioButtonOne.TabIndex = 9
        Me.RadioButtonOne.TabStop = True
        Me.RadioButtonOne.Text = "1"
        '
        'NumericUpDownSize
        '
        Me.NumericUpDownSize.Location = New System.Drawing.Point(8, 16)
        Me.NumericUpDownSize.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.NumericUpDownSize.Name = "NumericUpDownSize"
        Me.NumericUpDownSize.Size = New System.Drawing.Size(48, 20)
        Me.NumericUpDownSize.TabIndex = 8
        Me.NumericUpDownSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'GroupBoxOption
        '
        Me.GroupBoxOption.Controls.Add(Me.NumericUpDownStrike)
        Me.GroupBoxOption.Controls.Add(Me.cboTenor)
        Me.GroupBoxOption.Controls.Add(Me.LabelStrike)
        Me.GroupBoxOption.Controls.Add(Me.LabelTenor)
        Me.GroupBoxOption.Controls.Add(Me.RadioButtonPut)
        Me.GroupBoxOption.Controls.Add(Me.RadioButtonCall)
        Me.GroupBoxOption.Location = New System.Drawing.Point(216, 7)
        Me.GroupBoxOption.Name = "GroupBoxOption"
        Me.GroupBoxOption.Size = New System.Drawing.Size(160, 96)
        Me.GroupBoxOption.TabIndex = 46
        Me.GroupBoxOption.TabStop = False
        Me.GroupBoxOption.Text = "GroupBox3"
        '
        'NumericUpDownStrike
        '
        Me.NumericUpDownStrike.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.NumericUpDownStrike.Location = New System.Drawing.Point(62, 69)
        Me.NumericUpDownStrike.Name = "NumericUpDownStrike"
        Me.NumericUpDownStrike.Size = New System.Drawing.Size(90, 20)
        Me.NumericUpDownStrike.TabIndex = 7
        '
        'cboTenor
        '
        Me.cboTenor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTenor.Location = New System.Drawing.Point(62, 45)
        Me.cboTenor.Name = "cboTenor"
        Me.cboTenor.Size = New System.Drawing.Size(90, 21)
        Me.cboTenor.TabIndex = 6
        Me.cboTenor.Text = "ComboBox1"
        '
        'LabelStrike
        '
        Me.LabelStrike.Location = New System.Drawing.Point(22, 69)
        Me.LabelStrike.Name = "LabelStrike"
        Me.LabelStrike.Size = New System.Drawing.Size(48, 23)
        Me.LabelStrike.TabIndex = 36
        Me.LabelStrike.Text = "Label2"
        '
        'LabelTenor
        '
        Me.LabelTenor.Location = New System.Drawing.Point(22, 45)
        Me.LabelTenor.Name = "LabelTenor"
        Me.LabelTenor.Size = New System.Drawing.Size(48, 23)
        Me.LabelTenor.TabIndex = 35
        Me.LabelTenor.Text = "Label1"
        '
        'RadioButtonPut
        '
        Me.RadioButtonPut.AutoCheck = False
        Me.RadioButtonPut.Location = New System.Drawing.Point(96, 16)
        Me.RadioButtonPut.Name = "RadioButtonPut"
        Me.RadioButtonPut.Size = New System.Drawing.Size(56, 24)
        Me.RadioButtonPut.TabIndex = 5
        Me.RadioButtonPut.TabStop = True
        Me.RadioButtonPut.Text = "RadioButton3"
        '
        'RadioButtonCall
        '
        Me.RadioButtonCall.AutoCheck = False
        Me.RadioButtonCall.Location = New System.Drawing.Point(24, 16)
        Me.RadioButtonCall.Name = "RadioButtonCall"
        Me.RadioButtonCall.Size = New System.Drawing.Size(64, 24)
        Me.RadioButtonCall.TabIndex = 4
        Me.RadioButtonCall.TabStop = True
        Me.RadioButtonCall.Text = "RadioButton2"
        '
        'GroupBoxCash
        '
        Me.GroupBoxCash.Controls.Add(Me.RadioButtonCash)
        Me.GroupBoxCash.Location = New System.Drawing.Point(112, 7)
        Me.GroupBoxCash.Name = "GroupBoxCash"
        Me.GroupBoxCash.Size = New System.Drawing.Size(96, 43)
        Me.GroupBoxCash.TabIndex = 45
        Me.GroupBoxCash.TabStop = False
        Me.GroupBoxCash.Text = "GroupBox2"
        '
        'RadioButtonCash
        '
        Me.RadioButtonCash.AutoCheck = False
        Me.RadioButtonCash.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButtonCash.Location = New System.Drawing.Point(8, 16)
        Me.RadioButtonCash.Name = "RadioButtonCash"
        Me.RadioButtonCash.Size = New System.Drawing.Size(80, 24)
        Me.RadioButtonCash.TabIndex = 3
        Me.RadioButtonCash.TabStop = True
        Me.RadioButtonCash.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'GroupBoxProduct
        '
        Me.GroupBoxProduct.Controls.Add(Me.cboProduct)
        Me.GroupBoxProduct.Location = New System.Drawing.Point(13, 7)
        Me.GroupBoxProduct.Name = "GroupBoxProduct"
        Me.GroupBoxProduct.Size = New System.Drawing.Size(94, 43)
        Me.GroupBoxProduct.TabIndex = 44
        Me.GroupBoxProduct.TabStop = False
        Me.GroupBoxProduct.Text = "GroupBox1"
        '
        'cboProduct
        '
        Me.cboProduct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProduct.Location = New System.Drawing.Point(8, 16)
        Me.cboProduct.Name = "cboProduct"
        Me.cboProduct.Size = New System.Drawing.Size(78, 21)
        Me.cboProduct.TabIndex = 2
        '
        'LabelStatus
        '
        Me.LabelStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelStatus.ForeColor = System.Drawing.Color.Blue
        Me.LabelStatus.Location = New System.Drawing.Point(0, 414)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(394, 24)
        Me.LabelStatus.TabIndex = 17
        Me.LabelStatus.Text = "status"
        Me.LabelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PTFormOrder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonDismiss
        Me.ClientSize = New System.Drawing.Size(394, 438)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.PanelParamAndButtons)
        Me.Controls.Add(Me.PanelAccount)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "PTFormOrder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PTFormOrder"
        Me.PanelAccount.ResumeLayout(False)
        Me.PanelAccount.PerformLayout()
        Me.PanelParamAndButtons.ResumeLayout(False)
        Me.PanelParam.ResumeLayout(False)
        Me.GroupBoxType.ResumeLayout(False)
        CType(Me.NumericUpDownContLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownContStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxSize.ResumeLayout(False)
        CType(Me.NumericUpDownSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxOption.ResumeLayout(False)
        CType(Me.NumericUpDownStrike, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCash.ResumeLayout(False)
        Me.GroupBoxProduct.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Caps the size at the open quantity, so a reverse or hedge never exceeds the position. For
    ''' example, 150 becomes 100 when 100 is open. With no open position, the size is set to 0.
    ''' </summary>
    Private Sub SetNumericUpDownSizeControl(ByRef openPosition As IBTOpenPosition)
        If openPosition IsNot Nothing Then
            ' Only an oversized value is lowered; a size of 80 with 100 open stays 80, and a size
            ' equal to the open quantity is left as it is.
            If Me.NumericUpDownSize.Value > openPosition.Quantity Then
                Me.NumericUpDownSize.Value = openPosition.Quantity
            End If
        Else
            Me.NumericUpDownSize.Value = 0
        End If
    End Sub

    Protected Overridable Sub Account_OnUpdate(ByVal e As accountUpdateEventArgs)
        ' Invoke needs a window handle, so updates arriving before the handle exists or after
        ' disposal are dropped.
        If Me.IsHandleCreated And Not Me.IsDisposed Then
            ' Further gates drop the update while mApplication.running is false or while the form
            ' is closing, so no position is read for a form being torn down.
            If mApplication.running Then
                If Not mClosing Then
                    ' Only single-order forms track one open position; group forms and unnumbered
                    ' orders skip this.
                    If mOrderNumber > 0 And Not mIsGroupOrderForm Then
                        If Not mAccount Is Nothing Then
                            ' The open position is re-read from the account for this order number
                            ' on every update; BuySellButtonEnabled runs only after that refresh,
                            ' so anything it reads from mOpenPosition is current.
                            mOpenPosition = mAccount.OpenPosition(mOrderNumber)
                            BuySellButtonEnabled()
                            ' The size cap applies only to fill-and-reverse and fill-and-hedge.
                            If (mOperation = PTOrderOperationType.FILL_AND_REVERSE) Or (mOperation = PTOrderOperationType.FILL_AND_HEDGE) Then
                                ' Account updates can arrive off the UI thread, so the size change
                                ' is marshalled onto the thread that owns the control.
                                If Me.NumericUpDownSize.InvokeRequired Then
                                    ' Control.Invoke is synchronous: this thread waits until the
                                    ' UI thread has run SetNumericUpDownSizeControl with the
                                    ' refreshed position.
                                    Dim d As New dlgSetNumericUpDownSizeCtrl(AddressOf SetNumericUpDownSizeControl)
                                    ' The top-level control is preferred as the Invoke target;
                                    ' when the size control has no top-level parent, the size
                                    ' control itself is used instead.
                                    If Me.TopLevelControl IsNot Nothing Then
                                        Me.TopLevelControl.Invoke(d, New Object() {mOpenPosition})
                                    Else
                                        Me.NumericUpDownSize.Invoke(d, New Object() {mOpenPosition})
                                    End If
                                Else
                                    ' Already on the owning thread, so the cap is applied directly
                                    ' without marshalling.
                                    SetNumericUpDownSizeControl(mOpenPosition)
                                End If
                            End If

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public ReadOnly Property OperationType() As PTOrderOperationType Implements ProTrader.Base.IOrderForm.OperationType
        Get
            ' The same mOperation value decides in Account_OnUpdate whether the size cap applies,
            ' so callers going through IOrderForm see the mode that governs sizing.
            Return mOperation
        End Get
    End Property

    Public ReadOnly Property product() As String Implements ProTrader.Base.IOrderForm.product
        Get
            ' Returns an empty string when no product is selected.
            If mSelectedProduct IsNot Nothing Then
                ' The string comes from the value member of the selected product entry.
                Return mSelectedProduct.value
            Else
                Return String.Empty
            End If
        End Get
    End Property


End Class
End Namespace
