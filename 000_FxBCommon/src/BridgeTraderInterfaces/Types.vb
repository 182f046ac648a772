Namespace BridgeTraderInterfaces

    ''' <summary>
    ''' One account of the account list the server pushes.
    ''' </summary>
    Public Structure accountInfoStruct
        Public PersonNumber As Integer
        Public GroupNumber As Integer
        Public Multiplier As Integer
        Public PersonLevel As Integer
        Public PersonType As Integer
        Public OfficeNumber As Integer
        Public IsErrorAccount As Boolean
        Public IsDemoAccount As Boolean
        Public RestrictedAccess As List(Of String)
    End Structure

    ''' <summary>
    ''' One liquidity provider of the server's list.
    ''' </summary>
    Public Structure lpRowStruct
        Public lpID As Integer
        Public lpName As String
        Public active As Integer
        Public serviceReady As Integer
        Public txnType As Integer
        Public prefSettingsFeed As Integer
        Public dealerEnabled As Integer
    End Structure

    ''' <summary>
    ''' Who quoted a request for quote and how long the quote holds.
    ''' </summary>
    Public Class quoteAttributes
        Public lpID As Integer
        Public lpName As String
        Public feedID As Integer
        Public feedName As String
        Public QuoteIdentifier As Guid
        Public validUntil As Date
        Public Tradeable As Boolean
        Public StatusText As String
        Public Status As QuoteStatus
        Public Hedge As FxBPricesInterfaces.ILPHedgeQuote
    End Class

    Public Class ExecutionStatusEventArgs
        Inherits EventArgs
        Public Orders As IOrders
        Public UnknownResults As List(Of IOrderResult)
    End Class

    Public Class QuoteResponseEventArgs
        Inherits EventArgs
        Public Orders As IOrders
    End Class

    Public Class QuoteRequestStatusEventArgs
        Inherits EventArgs
    End Class

    Public Class accountUpdateEventArgs
        Inherits EventArgs
        Public Account As IBTAccount
        Public Exception As Exception
        Public ReloadReason As String
    End Class

    Public Delegate Sub ExecutionStatusEventHandler(sender As Object, e As ExecutionStatusEventArgs)
    Public Delegate Sub QuoteResponseEventHandler(sender As Object, e As QuoteResponseEventArgs)
    Public Delegate Sub QuoteRequestStatusEventHandler(sender As Object, e As QuoteRequestStatusEventArgs)

    Public Delegate Sub DealCreatedEventHandler(deal As String)
    Public Delegate Sub PersonMarginUpdateEventHandler(personNumber As Integer)
    Public Delegate Sub OpenPositionsUpdatedEventHandler(positions As IEnumerable(Of String), eventTime As String)
    Public Delegate Sub ServerEventHandler(serverEvent As BridgeTraderServerEvents)
    Public Delegate Sub LPConfigurationEventHandler()
    Public Delegate Sub AccountUpdateEventHandler()
    Public Delegate Sub ConfigurationEventHandler()
    Public Delegate Sub SpreadsEventHandler()

End Namespace
