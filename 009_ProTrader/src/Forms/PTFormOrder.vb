' Declares the controls, state fields and constructors of an order-entry form that extends a price
' form and implements an order-form interface. All three constructors funnel into the two-flag
' overload, which calls the base constructor and then builds the designer components. Outside
' design mode that overload creates an option quote row, caches the group-trade permission and the
' current user's ID, and wires up the account selector before setting the title strings. The
' language-update handler attached in the constructor is detached in Dispose, so the two must stay
' paired.
Imports FxBPricesInterfaces
Imports ProTrader.Controls
Imports BridgeTraderInterfaces
Imports ProTrader.Base

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements ProTrader.Base.IOrderForm

    ''' <summary>
    ''' Holds designer-created components; Dispose releases it only when it is not Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolTip As Controls.PTStylableToolTip
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents PanelParamAndButtons As Controls.PTXtraPanel
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents cboProduct As Controls.PTStylableLookUpEdit
    Friend WithEvents RadioButtonCash As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPut As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCall As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownStrike As Controls.PTStylableNumericUpDown
    Friend WithEvents cboTenor As Controls.PTStylableLookUpEdit
    Friend WithEvents LabelStrike As System.Windows.Forms.Label
    Friend WithEvents LabelTenor As System.Windows.Forms.Label
    Friend WithEvents GroupBoxProduct As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxCash As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOption As System.Windows.Forms.GroupBox
    Friend WithEvents NumericUpDownSize As Controls.PTStylableNumericUpDown
    Friend WithEvents RadioButtonHundred As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonTen As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonOne As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxSize As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxType As System.Windows.Forms.GroupBox
    Friend WithEvents cboOrderType As Controls.PTStylableLookUpEdit
    Friend WithEvents cboOrderTypeExt As Controls.PTStylableLookUpEdit
    Friend WithEvents NumericUpDownLimit As Controls.PTStylableNumericUpDown
    Friend WithEvents LabelAt As System.Windows.Forms.Label
    Friend WithEvents ButtonSell As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ButtonBuy As DevExpress.XtraEditors.SimpleButton

#Region " Constants "

    ''' <summary>
    ''' Fixed at two billion, which is below Integer.MaxValue (2,147,483,647).
    ''' </summary>
    Private mMAX_VALUE As Integer = 2000000000

#End Region

#Region " Enums "

#End Region

#Region " Variables "

    Protected mOperation As Models.PTOrderOperationType
    Private mAccountManager As Utilities.PTAccountSelectorManager
    Private mSelectedProduct As Models.PTListItem(Of String)
    Private mPreviousProduct As String
    Private mAtSymbol As String
    Private mOptionQuoteRow As PTOptionQuoteRow
    Private mOptionQuote As IOptionQuote
    Private mUpdateStrikeParam As Boolean = False
    Private mOrderStrike As Double
    Protected mOpenPosition As BridgeTraderInterfaces.IBTOpenPosition
    Private mOrderNumber As Long
    Private mFormLoaded As Boolean = False
    Private mLastBid As Double
    Private mLastAsk As Double

#End Region

#Region " Properties "

    ''' <summary>
    ''' Created with the shared application during construction, right after the base constructor
    ''' returns; being WithEvents, its events can be handled by methods with Handles clauses.
    ''' </summary>
    Private WithEvents mOrder As New PTOrder(Main.Main.ptApplication)

#End Region

    Protected mOrderType As BridgeTraderInterfaces.BridgeTraderOrderType
    Protected mTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce
    Private mFill As Double
    Protected mChangeTitle As String
    Protected mCloseTitle As String
    Protected mCreateTitle As String
    Protected mCreateTitle_ As String
    Protected mDefaultPerson As String
    Private mUpdating As Boolean = False
    Protected sellBuyButtonClickSyncPrimitive As Integer = 0
    Protected orderInProgressSyncObject As Object = New Object()
    Protected mMinSize As Double
    Protected mEnableBuySellButtons As Boolean = True
    Private mEnableButtonsOnPriceUpdate As Boolean
    Private mInitializeControls As Boolean = True
    Private mUserAcc As ProTrader.config.PTConfiguration.PTAccountWorkspaces
    Private mCommissionLbl As String
    Private mCommission As Double
    Protected mAccount As BridgeTraderInterfaces.IBTAccount
    Private mFormActivated As Boolean = False
    Private mNoOfferThisExpiry As String
    Private mCustomOrderSize As Integer = 0

    ' Spacing between controls on cashform
    Private Const ControlVerticalMargin As Integer = 10

    Private noOptionData As Boolean = False

    Protected mIsGroupOrderForm As Boolean = False
    Protected mCanGroupTrade As Boolean

    ''' <summary>
    ''' The same shared application instance that is passed to mOrder and to the option quote row.
    ''' </summary>
    Protected mApplication As ProTrader.Base.PTApplication = Main.Main.ptApplication

    Private mOpenAsSpotLimitOrder As Boolean = False
    ''' <summary>
    ''' Starts at Double.NegativeInfinity, a value that no finite price can equal.
    ''' </summary>
    Private mRequestedPriceForSpotLimit As Double = Double.NegativeInfinity

#Region " Constructors "

    ''' <summary>
    ''' Equivalent to passing False for both the workspace-loading flag and the docking flag.
    ''' </summary>
    Public Sub New()
        Me.New(False, False)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        ' Passes False for the workspace-loading flag and forwards only the docking choice.
        Me.New(False, dockableWindow)
    End Sub

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

        ' The base constructor receives both flags plus a fixed True.
        MyBase.New(LoadedByWorkspace, dockableWindow, True)


        ' Set before InitializeComponent, so the category is already in place while the controls
        ' are built.
        Me.Category = workspace.FxbCategory.Unknown
        ' The quote row depends on the shared application, so it is only created outside design
        ' mode.
        If Not DesignMode Then
            mOptionQuoteRow = New PTOptionQuoteRow(Main.Main.ptApplication)
        End If

        InitializeComponent()

        ' Registered only when a workspace exists; Dispose checks the same condition before
        ' removing the handler.
        If Main.Main.workspace IsNot Nothing Then AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage

        If Not DesignMode Then
            ' The permission is read once here and cached in a field rather than being queried
            ' each time it is needed.
            mCanGroupTrade = mApplication.CanGroupTrade()
            mDefaultPerson = ProTrader.Base.PTUser.currentUser.ID

            ' The selector must be initialized with the tooltip before its AccountManager is read
            ' on the next line.
            Me.InitializeAccountSelector(Me.AccountSelector, Me.ToolTip)
            Me.mAccountManager = Me.AccountSelector.AccountManager
            Me.mAccountManager.ShowAllPersonItemForUnselectedOffice = False


            ' Save the form border style in the mFormBorderStyle variable 
            ' so we can check when saving the form if user wants to modify setting
            Me.mFormBorderStyle = Me.FormBorderStyle

            ' Runs last, after the account and user setup.
            SetTitleStrings()

        End If
    End Sub

#End Region

#Region " Overriden Methods "
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then components.Dispose()
            ' Unhooking the handler stops the workspace from keeping a reference to the disposed
            ' form and from calling UpdateLanguage on it later.
            If Main.Main.workspace IsNot Nothing Then RemoveHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If
        ' The base form is disposed whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
End Namespace
