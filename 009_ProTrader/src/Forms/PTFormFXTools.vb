' Hosts one EvtaTro tool control, chosen by the tool type passed to the constructor, which also
' sets the form's client size. The control is created up front but is only wired and added to the
' panel once the form first becomes visible. At that point the trader service is fetched, its
' Execute event is hooked, styles are applied, and the control's contents stay hidden until it
' raises Loaded. Each Execute is marshalled to the UI thread and opens an order result dialog
' whose order method and send-order flag depend on the tool type.
Imports EvtaTro.Tools.Common.Services.EvtaTroTrader
Imports EvtaTro.Tools.Common.Interfaces
Imports EvtaTro.Tools.Common.Services.Language
Imports EvtaTro.Tools.Common.Services.Style
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Controls
Imports ProTrader.Models.Application
Imports ProTrader.Base

Namespace Forms
''' <summary>
''' Hosts one EvtaTro tool control picked at construction. The tool type never changes afterwards
''' and drives the screen name, order method, title and result dialog.
''' </summary>
Public Class PTFormFXTools
    Inherits PTForm

#Region "private member variables"

    ''' <summary>
    ''' LoadControl treats Nothing here as "not yet loaded", so once the service is assigned the
    ''' control is never added to the panel a second time.
    ''' </summary>
    Friend m_EvtaTroTraderService As IEvtaTroTraderService
    Private m_currentControl As IEvtaTroToolsUserControl
    Private m_LanguageService As ILanguageService
    Private m_StyleService As IStyleService
    Private m_application As PTApplication

    Private m_symbol As String
    Private m_fxToolType As FXToolTypes
    ''' <summary>
    ''' Set only by control_Loaded; until then every VisibleChanged calls LoadControl, which relies
    ''' on its own guard.
    ''' </summary>
    Private m_isControlLoaded As Boolean = False

#End Region 'End Region

#Region "Constructors"

    ''' <summary>
    ''' The control is created here but not placed on the form; that waits for LoadControl. A tool
    ''' type outside the five cases leaves m_currentControl as Nothing and keeps the designer's
    ''' size.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal fxToolType As FXToolTypes, ByRef symbol As String)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        InitializeComponent()

        m_symbol = symbol
        m_application = Main.Main.ptApplication

        'enable language service for FxAdvisor
        m_LanguageService = Main.Main.GetLanguageService()

        m_fxToolType = fxToolType
        ' Each case fixes both the hosted control and the client area, e.g. MarginCalculator gets
        ' 690 by 370 pixels.
        Select Case fxToolType
            Case FXToolTypes.OptionCalculator
                m_currentControl = New EvtaTro.Tools.OptionCalculator.UI.DevEx.OptionCalculatorUserControl(m_LanguageService)
                ClientSize = New Size(845, 635)
            Case FXToolTypes.MarginCalculator
                m_currentControl = New EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl(m_LanguageService)
                ClientSize = New Size(690, 370)
            Case FXToolTypes.PricingModel
                m_currentControl = New EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.VolatilityPricingModelUserControl(m_LanguageService)
                ClientSize = New Size(810, 600)
            Case FXToolTypes.RiskManager
                m_currentControl = New EvtaTro.Tools.RiskManager.UI.DevEx.RiskManagerUserControl(m_LanguageService)
                ClientSize = New Size(1000, 530)
            Case FXToolTypes.StrategyOptimizer
                m_currentControl = New EvtaTro.Tools.StrategyOptimizer.UI.DevEx.StrategyOptimizerUserControl(m_LanguageService)
                ClientSize = New Size(1080, 580)
        End Select

    End Sub

#End Region 'End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The tool name is appended so each tool type gets its own screen name, e.g.
    ''' "PTFormFXTools.RiskManager".
    ''' </summary>
    Friend Overrides Function ScreenName() As String
        Return "PTFormFXTools." & m_fxToolType.ToString
    End Function

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Maps the tool type to the order method tagged on orders from this form; any value outside
    ''' the enum falls through to unspecified_tool.
    ''' </summary>
    Public ReadOnly Property OrderMethod() As PTOrder.orderMethods
        Get
            Select Case Me.FXToolType
                Case FXToolTypes.OptionCalculator
                    Return PTOrder.orderMethods.option_calculator
                Case FXToolTypes.PricingModel
                    Return PTOrder.orderMethods.pricing_model
                Case FXToolTypes.RiskManager
                    Return PTOrder.orderMethods.risk_manager
                Case FXToolTypes.MarginCalculator
                    Return PTOrder.orderMethods.margin_calculator
                Case FXToolTypes.StrategyOptimizer
                    Return PTOrder.orderMethods.strategy_optimizer
            End Select
            Return PTOrder.orderMethods.unspecified_tool
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            Return m_symbol
        End Get
    End Property

    Public ReadOnly Property FXToolType() As FXToolTypes
        Get
            Return m_fxToolType
        End Get
    End Property

#End Region 'End Region

#Region "Private Methods"

    ''' <summary>
    ''' Lets the hosted control run its own close logic; the Nothing check covers a tool type that
    ''' created no control.
    ''' </summary>
    Private Sub PTFormFXTools_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If m_currentControl IsNot Nothing Then
            m_currentControl.OnBeforeClose()
        End If
    End Sub

    ''' <summary>
    ''' Here update language
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoadCore()
        ' Applies the configured language before logging which tool was opened at Info level.
        UpdateLanguage()

        ApplicationModel.Logger.WriteToLog("Opening tool: " & m_fxToolType.ToString, LoggerConstants.LogLevel.Info)
    End Sub

    ''' <summary>
    ''' The service must be assigned to the control before UpdateStyle runs. Contents are hidden and
    ''' the Loaded handler attached before the control joins the panel, so a Loaded raised as it is
    ''' shown is not missed.
    ''' </summary>
    Private Sub LoadControl()
        If m_EvtaTroTraderService Is Nothing Then
            'put the m_EvtaTroTraderService into above scope
            'and let festartup to control it
            m_EvtaTroTraderService = m_application.GetFxBTraderService()
            ' Every Execute raised by the service opens a result dialog through ExecuteHandler.
            AddHandler m_EvtaTroTraderService.Execute, AddressOf ExecuteHandler
            m_currentControl.EvtaTroTraderService = m_EvtaTroTraderService

            UpdateStyle()

            m_currentControl.HideContents()
            AddHandler m_currentControl.Loaded, AddressOf control_Loaded
            Me.pnlTool.Controls.Add(m_currentControl)
        End If

    End Sub

    ''' <summary>
    ''' Shows the contents hidden in LoadControl and flags the form as loaded, which stops further
    ''' LoadControl calls from VisibleChanged.
    ''' </summary>
    Private Sub control_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CType(sender, IEvtaTroToolsUserControl).ShowContents()
        m_isControlLoaded = True
    End Sub



    ''' <summary>
    ''' The title is chosen by the runtime type of the hosted control rather than m_fxToolType, and
    ''' falls back to "PTForm" when no control exists.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            If TypeOf m_currentControl Is EvtaTro.Tools.OptionCalculator.UI.DevEx.OptionCalculatorUserControl Then
                Return mStrings.GetValue("label.option.calculator.titlecase")
            ElseIf TypeOf m_currentControl Is EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl Then
                Return mStrings.GetValue("label.margin.calculator.titlecase")
            ElseIf TypeOf m_currentControl Is EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.VolatilityPricingModelUserControl Then
                Return mStrings.GetValue("label.volatility.pricing.model.titlecase")
            ElseIf TypeOf m_currentControl Is EvtaTro.Tools.RiskManager.UI.DevEx.RiskManagerUserControl Then
                Return mStrings.GetValue("label.risk.manager.titlecase")
            ElseIf TypeOf m_currentControl Is EvtaTro.Tools.StrategyOptimizer.UI.DevEx.StrategyOptimizerUserControl Then
                Return mStrings.GetValue("label.strategy.optimizer.titlecase")
            Else
                Return "PTForm"
            End If
        End Get
    End Property
    ''' <summary>
    ''' when click the language menu in the protrader app, try to run this method
    ''' because the languageservice is inited from the server , everytime it is launched, it is the same.
    ''' not sure if the warnings about ChangeCulture of FxB app will be logged if do it everytime it is opened
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateLanguage()
        ' Skipped when there is no control or it has no language service; a failing ChangeCulture
        ' is reported in an error box, and the base update still runs in every case.
        If ((Not m_currentControl Is Nothing) AndAlso (Not m_currentControl.LanguageService Is Nothing)) Then
            Try
                m_currentControl.LanguageService.ChangeCulture(Main.Main.config.parameters.language)
            Catch ex As Exception
                mMsgBox.ErrorMsg(mStrings.GetValue("error.language.update.failed.sentencecase"), ex)
            End Try

        End If
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' when click the language menu in the protrader app, try to run this method
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStyle()
        ' Base styling comes first, then a fresh StyleService is built on each call from the
        ' default styles file.
        MyBase.UpdateStyle()
        'to solve the issue that the toolbar is always using blue buttons
        'when the workspace is docking_2
        If Main.Main.workspace.styles.grid IsNot Nothing Then
            m_StyleService = New StyleService(Main.Main.config.defaultStylesFile)
            m_StyleService.SetXMLOverride(Main.Main.workspace.SaveToString())
        Else
            m_StyleService = New StyleService(Main.Main.config.defaultStylesFile)
        End If

        ' Dereferences the control directly, so this needs a control created by the constructor.
        m_currentControl.StyleService = m_StyleService
    End Sub

    Private Delegate Sub ExecuteHandlerDelegate(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub ExecuteHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Execute may arrive on another thread; Invoke re-runs this method synchronously on the
        ' top-level control's thread with the same arguments.
        If Me.InvokeRequired Then
            Me.TopLevelControl.Invoke(New ExecuteHandlerDelegate(AddressOf ExecuteHandler), sender, e)
        Else
            ' The sender is expected to be the orders object; any other type makes CType throw.
            Dim oms As BridgeTraderInterfaces.IOrders = CType(sender, BridgeTraderInterfaces.IOrders)
            Dim sendOrderDialog As Boolean
            ' MarginCalculator, StrategyOptimizer and RiskManager pass False; OptionCalculator,
            ' PricingModel and any other value pass True as the send-order flag.
            Select Case Me.FXToolType
                Case FXToolTypes.MarginCalculator
                    sendOrderDialog = False
                Case FXToolTypes.StrategyOptimizer
                    sendOrderDialog = False
                Case FXToolTypes.RiskManager
                    sendOrderDialog = False
                Case Else
                    sendOrderDialog = True
            End Select

            Dim fx_tools_result_dialog As New PTFormOrderResult(False, False, oms, sendOrderDialog, Me.OrderMethod, Nothing)
            ' The dialog is shown only when its result grid exists; it is non-modal, centred on
            ' screen and owned by this form.
            If fx_tools_result_dialog IsNot Nothing AndAlso fx_tools_result_dialog.PTOrderResultGrid IsNot Nothing Then
                fx_tools_result_dialog.StartPosition = FormStartPosition.CenterScreen
                fx_tools_result_dialog.Owner = Me
                fx_tools_result_dialog.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' VisibleChanged also fires on hiding; the guard inside LoadControl makes repeated calls
    ''' harmless.
    ''' </summary>
    Private Sub PTFormFXTools_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Loading the control before it is visible messes up the size
        ' of the Option Calculator leg grid.
        If Not m_isControlLoaded Then
            LoadControl()
        End If
    End Sub

#End Region 'End Region

#Region "Enumerations"
    ''' <summary>
    ''' Numeric values are fixed 0 to 4; ScreenName and the log use the member names.
    ''' </summary>
    Public Enum FXToolTypes
        OptionCalculator = 0
        MarginCalculator = 1
        PricingModel = 2
        RiskManager = 3
        StrategyOptimizer = 4
    End Enum
#End Region '

End Class

End Namespace
