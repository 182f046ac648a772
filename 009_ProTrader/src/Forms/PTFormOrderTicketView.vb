Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ProTrader.Base

Namespace Forms

    ''' <summary>
    ''' The ticket opened on a position from Open positions: the order ticket set to close the
    ''' position (BeginClosePosition) or change its waiting order (BeginChangeOrder).
    ''' </summary>
    Public Class PTFormOrderTicketView
        Inherits PTFormOrder
        Implements IOrderForm

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
        End Sub

        ''' <summary>The position the ticket works on.</summary>
        Public ReadOnly Property OpenPosition As IBTOpenPosition
            Get
                Return mOpenPosition
            End Get
        End Property

        Private Sub InitializeTicket(ByVal operationType As Models.PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As IBTOpenPosition = Nothing, Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbOptionCall, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements IOrderForm.InitializeForm
            InitializeForm(TicketOperation(operationType), product, customOrderSize, position, optionType, strike, tenor)
        End Sub

        ''' <summary>Open positions' operations on a position as the order ticket names them.</summary>
        Friend Shared Function TicketOperation(ByVal operationType As Models.PTOrderOperationType) As Models.PTOrderOperationType
            Select Case operationType
                Case Models.PTOrderOperationType.BeginClosePosition : Return Models.PTOrderOperationType.Close
                Case Models.PTOrderOperationType.BeginChangeOrder : Return Models.PTOrderOperationType.change
                Case Else : Return operationType
            End Select
        End Function

    End Class

End Namespace
