Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Namespace Base

    ''' <summary>An order ticket: set up for an operation on a product, then shown.</summary>
    Public Interface IOrderForm

        ''' <summary>A spot ticket with a limit price.</summary>
        Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, ByVal requestedPriceSpotLimit As Double, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0)

        ''' <summary>A cash or option ticket; the defaults open a cash buy ticket.</summary>
        Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As IBTOpenPosition = Nothing, Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbOptionCall, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "")

        Sub DisplayForm()

        ReadOnly Property OperationType As Models.PTOrderOperationType

        ReadOnly Property product As String

    End Interface

End Namespace
