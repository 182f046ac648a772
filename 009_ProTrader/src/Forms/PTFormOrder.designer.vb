Namespace Forms
Partial Public Class PTFormOrder
	Inherits ProTrader.Forms.PTFormPrices

    Friend WithEvents ButtonDismiss As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CheckBoxCommission As System.Windows.Forms.CheckBox
	Friend WithEvents TextBoxCommission As ProTrader.Controls.PTStylableTextBox
	Friend WithEvents LabelCommissionBuy As System.Windows.Forms.Label
	Friend WithEvents LabelCommissionSell As System.Windows.Forms.Label
    Friend WithEvents AccountSelector As Controls.PTAccountSelector
    Friend WithEvents CheckBoxContingent As System.Windows.Forms.CheckBox
    Protected Friend WithEvents PanelParam As Controls.PTXtraPanel
    Friend WithEvents CheckBoxContingentStop As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxContingentLimit As System.Windows.Forms.CheckBox
    Friend WithEvents lblOneCancelsOther As System.Windows.Forms.Label
    Friend WithEvents cboOrderTypeContLimitExt As Controls.PTStylableLookUpEdit
    Friend WithEvents NumericUpDownContLimit As Controls.PTStylableNumericUpDown
    Friend WithEvents cboOrderTypeContStopExt As Controls.PTStylableLookUpEdit
    Friend WithEvents NumericUpDownContStop As Controls.PTStylableNumericUpDown
    Protected Friend WithEvents PanelAccount As Controls.PTXtraPanel
End Class
End Namespace
