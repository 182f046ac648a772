Imports FxBPricesInterfaces

''' <summary>
''' Stand-in trading server (stubs/TradingServer), not the product's server: the pricing object
''' that 001's CPricesRemote calls (IFxBPricesServer). It hands out the market's symbols, current
''' and historic prices, each symbol's pricing settings and an account's values for it, and pushes
''' every new price to the clients attached with a live session.
''' </summary>
Public Class PricesServer
    Inherits MarshalByRefObject
    Implements IFxBPricesServer

    Private ReadOnly _trading As Trading
    Private ReadOnly _clients As New Dictionary(Of String, FxBRemotingClient.FxBRemotingClient.ClientCallback)

    Public Sub New(trading As Trading)
        _trading = trading
        AddHandler trading.Prices.PriceChanged, AddressOf Push
    End Sub

    Public Function ServerDateTime() As Date Implements FxBRemotingClient.IFxBRemotingServer.ServerDateTime
        Return Date.UtcNow
    End Function

    Public Sub AttachClient(SessionID As String, ClientCallbackName As String) Implements IFxBPricesServer.AttachClient
        If Not _trading.IsSession(SessionID) Then Throw New InvalidOperationException("expired_session")
        SyncLock _clients
            _clients(ClientCallbackName) = DirectCast(Activator.GetObject(GetType(FxBRemotingClient.FxBRemotingClient.ClientCallback), ClientCallbackName), FxBRemotingClient.FxBRemotingClient.ClientCallback)
        End SyncLock
    End Sub

    Public Function GetSymbols() As SymbolRecord() Implements IFxBPricesServer.GetSymbols
        Return _trading.Prices.Instruments.Values.Select(Function(i) i.Record).ToArray()
    End Function

    Public Function GetCurrentPrice(Symbol As String) As PriceRecord Implements IFxBPricesServer.GetCurrentPrice
        Return _trading.Prices.Current(Symbol)
    End Function

    Public Function GetHistoricPrice(Symbol As String, PriceDate As Date) As PriceRecord Implements IFxBPricesServer.GetHistoricPrice
        Return _trading.Prices.Historic(Symbol, PriceDate)
    End Function

    ''' <summary>The symbol's settings, the same for every account.</summary>
    Public Function GetCompanySettings(AccountNumber As String, Symbol As String) As String Implements IFxBPricesServer.GetCompanySettings
        Dim item As Market.Instrument = _trading.Prices.Find(Symbol)
        Return If(item Is Nothing, "", item.SettingsXml)
    End Function

    ''' <summary>
    ''' The symbol's contract size (also the spot amount its interest is reckoned on), smallest
    ''' stop or limit distance, midchange trigger and interest percents; and the margin percent of
    ''' the account, spot and option alike, when the number is an account's.
    ''' </summary>
    Public Function GetAccountValues(AccountNumber As String, Symbol As String) As Dictionary(Of SAMDataValues, Double) Implements IFxBPricesServer.GetAccountValues
        Dim values As New Dictionary(Of SAMDataValues, Double)
        Dim item As Market.Instrument = _trading.Prices.Find(Symbol)
        If item Is Nothing Then Return values
        values(SAMDataValues.lotSizeShares) = item.ContractSize
        values(SAMDataValues.SAM_Spot) = item.ContractSize
        values(SAMDataValues.MinTradingIncrement) = Market.Num(item.Data, "mintradingincrement")
        values(SAMDataValues.SelectMidchangeTrigger) = Market.Num(item.Data, "midchangetrigger")
        values(SAMDataValues.SAM_LongInterest) = Market.Num(item.Data, "longinterest")
        values(SAMDataValues.SAM_ShortInterest) = Market.Num(item.Data, "shortinterest")
        Dim number As Integer, account As Trading.Account = Nothing
        If Integer.TryParse(AccountNumber, number) AndAlso _trading.Accounts.TryGetValue(number, account) Then
            values(SAMDataValues.DefaultMarginPercentSpot) = Market.Num(account.Data, "marginpercent")
            values(SAMDataValues.DefaultMarginPercentOption) = Market.Num(account.Data, "marginpercent")
        End If
        Return values
    End Function

    ''' <summary>A client that no longer answers is dropped.</summary>
    Private Sub Push(record As PriceRecord)
        Dim clients As KeyValuePair(Of String, FxBRemotingClient.FxBRemotingClient.ClientCallback)()
        SyncLock _clients
            clients = _clients.ToArray()
        End SyncLock
        For Each client In clients
            Try
                client.Value.BatchUpdateEvent(record)
            Catch ex As Exception
                SyncLock _clients
                    _clients.Remove(client.Key)
                End SyncLock
            End Try
        Next
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
