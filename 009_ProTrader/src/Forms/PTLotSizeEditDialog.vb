' Lets the user edit a lot-size increment and ten lot-size presets held in the current user's
' account trading defaults. The constructor limits every spin box to the range 0 to the
' application's quantity limit and fills them with factory presets, and loading the form then
' replaces those with the stored account values if they pass validation. OK writes the increment
' and all ten presets back into the account's trading defaults, and Cancel closes without writing.
' Changing the increment sets the arrow step of every preset box, and workspace language updates
' re-apply the captions.
Imports ProTrader.Controls

Namespace Forms
Public Class PTLotSizeEditDialog
    Inherits PTForm

    ''' <summary>
    ''' The value 100 is replaced in the constructor by the application's quantity limit. It caps
    ''' the spin box maxima, clamps the reset values and bounds the stored values accepted on load.
    ''' </summary>
    Private ReadOnly MaxLotSize As Long = 100

    ' Actual factory values for Minimum Lot Size and Default Lot Size Increment
    Public Const FactoryMinLotSize As UInteger = 0
    Public Const FactoryDefaultLotSizeIncrement As UInteger = 1
    Public Const FactoryDefaultLotSize As UInteger = 1

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This must run before the Maximum assignments and the reset below, because both read
        ' MaxLotSize.
        MaxLotSize = ProTrader.Main.Main.ptApplication.QuantityLimit

        If ProTrader.Main.Main.workspace IsNot Nothing Then
            ' The handler is attached only when a workspace exists. Without one, captions are set
            ' only when the form loads.
            AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

        ' Set max/min values for NumericUpDown controls
        LotsIncrementNumericUpDown.Minimum = 0
        Lots1NumericUpDown.Minimum = 0
        Lots2NumericUpDown.Minimum = 0
        Lots3NumericUpDown.Minimum = 0
        Lots4NumericUpDown.Minimum = 0
        Lots5NumericUpDown.Minimum = 0
        Lots6NumericUpDown.Minimum = 0
        Lots7NumericUpDown.Minimum = 0
        Lots8NumericUpDown.Minimum = 0
        Lots9NumericUpDown.Minimum = 0
        Lots10NumericUpDown.Minimum = 0

        ' The maxima must be set before ResetLotSizeUpDownControls, because a NumericUpDown throws
        ' when Value is assigned outside its Minimum..Maximum range.
        LotsIncrementNumericUpDown.Maximum = MaxLotSize
        Lots1NumericUpDown.Maximum = MaxLotSize
        Lots2NumericUpDown.Maximum = MaxLotSize
        Lots3NumericUpDown.Maximum = MaxLotSize
        Lots4NumericUpDown.Maximum = MaxLotSize
        Lots5NumericUpDown.Maximum = MaxLotSize
        Lots6NumericUpDown.Maximum = MaxLotSize
        Lots7NumericUpDown.Maximum = MaxLotSize
        Lots8NumericUpDown.Maximum = MaxLotSize
        Lots9NumericUpDown.Maximum = MaxLotSize
        Lots10NumericUpDown.Maximum = MaxLotSize

        ' Factory values are the starting state, so they stay visible whenever the stored settings
        ' are rejected on load.
        ResetLotSizeUpDownControls()

    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' The reset button is styled here because the base styling may not cover it.
        Me.ResetButton.BackColor = mWindowStyle.buttonBackColor.ToColor
        LotsGroupBox.ApplyGroupBoxStyle()
        OtherSettingsGroupBox.ApplyGroupBoxStyle()
        MaximizeBox = False
        MinimizeBox = False
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click


        ' The values below are written straight into this account object. This method does not
        ' save it anywhere.
        Dim accountInfo As config.PTConfiguration.PTAccountWorkspaces = ProTrader.Main.Main.config.GetAccountInfo(ProTrader.Base.PTUser.currentUser)


        accountInfo.tradingDefaults.lotSizeIncrement = CUInt(LotsIncrementNumericUpDown.Value)


        If accountInfo.tradingDefaults.lotsSizePresets Is Nothing Then
            accountInfo.tradingDefaults.lotsSizePresets = New List(Of UInteger)
        End If

        ' The list is cleared and refilled in Lots1..Lots10 order, so indices 0..9 match the
        ' boxes. UpdateLotSizeControls reads them back by those indices and accepts only a list of
        ' exactly ten.
        accountInfo.tradingDefaults.lotsSizePresets.Clear()
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots1NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots2NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots3NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots4NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots5NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots6NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots7NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots8NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots9NumericUpDown.Value))
        accountInfo.tradingDefaults.lotsSizePresets.Add(CUInt(Lots10NumericUpDown.Value))


        ' Setting DialogResult lets a caller of ShowDialog tell OK apart from Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    ''' <summary>
    ''' These are the factory preset sizes in box order: 1, 2, 3, 4, 5, 10, 15, 20, 25 and 50.
    ''' </summary>
    Public Enum LotSizeFactoryPresets As UInteger
        Size1 = 1
        Size2 = 2
        Size3 = 3
        Size4 = 4
        Size5 = 5
        Size6 = 10
        Size7 = 15
        Size8 = 20
        Size9 = 25
        Size10 = 50
    End Enum

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ResetLotSizeUpDownControls()
    End Sub

    Private Sub ResetLotSizeUpDownControls()

        ' Each factory value is clamped to MaxLotSize. For example, with a quantity limit of 20,
        ' Size9 (25) and Size10 (50) both become 20, while the increment gets Size1, which is 1.
        LotsIncrementNumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size1), MaxLotSize)
        Lots1NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size1), MaxLotSize)
        Lots2NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size2), MaxLotSize)
        Lots3NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size3), MaxLotSize)
        Lots4NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size4), MaxLotSize)
        Lots5NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size5), MaxLotSize)
        Lots6NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size6), MaxLotSize)
        Lots7NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size7), MaxLotSize)
        Lots8NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size8), MaxLotSize)
        Lots9NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size9), MaxLotSize)
        Lots10NumericUpDown.Value = Math.Min(CLng(LotSizeFactoryPresets.Size10), MaxLotSize)

    End Sub

    ''' <summary>
    ''' This also fires when the reset or the load sets the increment, so the arrow step always
    ''' follows the shown increment. With an increment of 0, the preset arrows leave their values
    ''' unchanged.
    ''' </summary>
    Private Sub LotsIncrementNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LotsIncrementNumericUpDown.ValueChanged
        Lots1NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots2NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots3NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots4NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots5NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots6NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots7NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots8NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots9NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
        Lots10NumericUpDown.Increment = LotsIncrementNumericUpDown.Value
    End Sub

    Private Sub UpdateLotSizeControls()

        Dim accountInfo As config.PTConfiguration.PTAccountWorkspaces = ProTrader.Main.Main.config.GetAccountInfo(ProTrader.Base.PTUser.currentUser)

        ' Alert user and do not proceed if lot size preference increment is not valid (not within Min and Max Lot Limit)
        If accountInfo.tradingDefaults.lotSizeIncrement < 0 OrElse accountInfo.tradingDefaults.lotSizeIncrement > MaxLotSize Then
            mMsgBox.ErrorMsg(mStrings.GetValue("error.invalid.lot.size.user.settings.not.applied"))
            Exit Sub
        End If

        ' Alert user and do not proceed if any of the lot size preference presets is not valid (not within Min and Max Lot Limit)
        Dim lotsize As ULong
        ' When the list is missing or does not hold exactly ten entries, nothing is applied, not
        ' even the increment, and the factory values from the constructor remain.
        If (Not accountInfo.tradingDefaults.lotsSizePresets Is Nothing) AndAlso accountInfo.tradingDefaults.lotsSizePresets.Count = 10 Then
            For Each lotsize In accountInfo.tradingDefaults.lotsSizePresets
                ' A single out-of-range preset rejects the whole set, and the user sees the same
                ' error as for a bad increment.
                If lotsize < 0 OrElse lotsize > MaxLotSize Then
                    mMsgBox.ErrorMsg(mStrings.GetValue("error.invalid.lot.size.user.settings.not.applied"))
                    Exit Sub
                End If
            Next lotsize

            ' Lot Size Presets are validated, can proceed further
            LotsIncrementNumericUpDown.Value = accountInfo.tradingDefaults.lotSizeIncrement
            ' Every value here has already passed the MaxLotSize check, so these assignments stay
            ' within each box's Maximum.
            Lots1NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(0)
            Lots2NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(1)
            Lots3NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(2)
            Lots4NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(3)
            Lots5NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(4)
            Lots6NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(5)
            Lots7NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(6)
            Lots8NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(7)
            Lots9NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(8)
            Lots10NumericUpDown.Value = accountInfo.tradingDefaults.lotsSizePresets(9)
        End If

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            ' The title comes from the string table, so it follows the current language.
            Return mStrings.GetValue("label.edit.lot.size.titlecase")
        End Get
    End Property

    ''' <summary>
    ''' Captions are set first. The stored account settings then override the factory values the
    ''' constructor put in place.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        UpdateLotSizeControls()
    End Sub

    ''' <summary>
    ''' The local captions are applied before the base class runs its own language update.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Only the group boxes, the increment label and the three buttons get captions here. The
    ''' preset boxes have no text of their own.
    ''' </summary>
    Private Sub SetLanguage()
        LotsGroupBox.Text = mStrings.GetValue("lbl.lots.titlecase")
        OtherSettingsGroupBox.Text = mStrings.GetValue("label.other.settings.titlecase")
        IncerementLabel.Text = mStrings.GetValue("label.increment.titlecase")
        OK_Button.Text = mStrings.GetValue("button.ok")
        Cancel_Button.Text = mStrings.GetValue("button.cancel")
        ResetButton.Text = mStrings.GetValue("button.reset")
    End Sub
End Class
End Namespace
