' Declares what the bridge trader needs from its back-end connection: session handling, reference
' data and privileges, order execution, and prices for exchange rates, company prices and option
' quotes. Most results come back as strings, and prices come back as typed price interfaces.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Public Interface IBTConnector

    Function Version(ByVal Host As String, ByRef HostOut As String) As String

    Function Login(ByVal UserID As String, ByVal Password As String, ByVal SessionID As String) As String

    Function Locales() As String

    Function TabPrivs() As String

    Function Reports() As String

    Sub ExecuteOrders(ByVal Orders As IOrders)

    Function GetPerson(ByVal personNumber As String) As String

    Function Logoff() As String

    Function GetAllSymbols() As ISymbolCollection

    ''' <summary>
    ''' Open positions read the mid of the returned prices to convert results into a base currency.
    ''' </summary>
    Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As DateTime) As IPrices

    Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As ICompanyPrices

    Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote

    ''' <summary>
    ''' Overload that takes an optional cut time. Open positions call this one and pass the
    ''' expiration's time of day.
    ''' </summary>
    Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal CutTime As TimeSpan?, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote

    Function BTRemotingURI() As String

End Interface
