Imports System.Globalization
Imports System.Threading
Imports FxBPrices
Imports FxBPricesInterfaces

''' <summary>
''' Stand-in trading server (stubs/TradingServer), not the product's server: the symbols of its
''' data file and their prices. Every price interval each mid moves a random step of its
''' volatility; bid and ask stand half the spread either side; the open is the first bid, the
''' last close the mid then, the last the mid now. Each price is kept, for the
''' historic prices, and handed to PriceChanged. The pricing settings of each symbol are built
''' with 001's own CCompanySettings and CPricesSettings and exported as 001 exports them.
''' </summary>
Public Class Market

    Public Class Instrument
        Public Record As SymbolRecord
        ''' <summary>The symbol's element of the data file.</summary>
        Public Data As XElement
        Public Spread As Double
        Public Volatility As Double
        Public ContractSize As Double
        Public Bid As Double
        ''' <summary>The bid the server started with: the day's open; the mid then is the last close.</summary>
        Public Open As Double
        Public High As Double
        Public Low As Double
        Public SettingsXml As String
        Public ReadOnly History As New List(Of PriceRecord)

        Public ReadOnly Property Ask As Double
            Get
                Return Math.Round(Bid + Spread, Record.DecimalPlaces)
            End Get
        End Property
    End Class

    Private Const MaxHistory As Integer = 100000

    Public ReadOnly Instruments As New Dictionary(Of String, Instrument)(StringComparer.OrdinalIgnoreCase)
    Public Event PriceChanged(record As PriceRecord)

    Private ReadOnly _random As New Random()
    Private ReadOnly _intervalSeconds As Double
    Private ReadOnly _timer As Timer

    Public Sub New(data As XElement)
        Dim today As Date = Date.UtcNow.Date
        Dim calendar As New CFXCalendar()
        For Each symbol As XElement In data.<symbol>
            Dim ccy1 As String = symbol.@ccy1, ccy2 As String = symbol.@ccy2
            Dim item As New Instrument With {.Data = symbol,
                .Record = New SymbolRecord With {.ID = CInt(symbol.@id), .Symbol = ccy1 & CExchangeRate.CExchangeRate_Base & ccy2,
                    .SymbolLongName = ccy1 & "/" & ccy2, .SymbolDescription = ccy1 & "/" & ccy2, .BaseCurrency = ccy2, .CCY1 = ccy1, .CCY2 = ccy2,
                    .IsG10 = True, .DecimalPlaces = CInt(symbol.@decimals), .AssetType = AssetTypes.fxbapDefault},
                .Spread = Num(symbol, "spread"), .Volatility = Num(symbol, "volatility"), .ContractSize = Num(symbol, "contractsize"), .Bid = Num(symbol, "bid")}
            item.High = item.Bid
            item.Low = item.Bid
            item.Open = item.Bid
            item.SettingsXml = SettingsXml(symbol.<settings>, calendar, today)
            item.History.Add(Snapshot(item))
            Instruments(item.Record.Symbol) = item
        Next
        _intervalSeconds = Num(data, "priceinterval") / 1000
        _timer = New Timer(AddressOf Tick, Nothing, CInt(_intervalSeconds * 1000), CInt(_intervalSeconds * 1000))
    End Sub

    Public Shared Function Num(element As XElement, name As String) As Double
        Return Double.Parse(element.Attribute(name).Value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' One settings model (model 0) of the symbol's entries, each from today to its expiry, as
    ''' ICompanySettingsCollection.ExportXML writes it.
    ''' </summary>
    Private Shared Function SettingsXml(entries As IEnumerable(Of XElement), calendar As IFXCalendar, today As Date) As String
        Dim prices As New CCompanyPrices(Nothing, False)
        Dim model As ICompanySettings = New CCompanySettings(prices)
        For Each entry As XElement In entries
            Dim settings As New CPricesSettings(prices, calendar) With {.EntryDate = today, .ExpirationDate = today.AddDays(Num(entry, "days"))}
            For Each value As XAttribute In entry.Attributes().Where(Function(a) a.Name.LocalName <> "days")
                settings.SettingsData(CType([Enum].Parse(GetType(SettingValueTypes), value.Name.LocalName), SettingValueTypes)) = Num(entry, value.Name.LocalName)
            Next
            model.Add(settings)
        Next
        prices.SettingsModels.Add(model)
        Return prices.SettingsModels.ExportXML()
    End Function

    ''' <summary>The instrument of a symbol's short name (as orders name it) or long name (as positions do).</summary>
    Public Function Find(symbol As String) As Instrument
        Dim item As Instrument = Nothing
        If symbol IsNot Nothing AndAlso Not Instruments.TryGetValue(symbol, item) Then item = Instruments.Values.FirstOrDefault(Function(i) i.Record.SymbolLongName = symbol)
        Return item
    End Function

    ''' <summary>The instrument's price now, as the pricing object hands it out.</summary>
    Private Shared Function Snapshot(item As Instrument) As PriceRecord
        Dim now As Date = Date.UtcNow
        Dim record As New PriceRecord With {.Symbol = item.Record.Symbol, .SymbolLongName = item.Record.SymbolLongName, .BankName = "TradingServer", .TradeDate = now, .EntryDate = now}
        record.Values(PriceValueTypes.Bid) = item.Bid
        record.Values(PriceValueTypes.Ask) = item.Ask
        record.Values(PriceValueTypes.Mid) = (item.Bid + item.Ask) / 2
        record.Values(PriceValueTypes.high) = item.High
        record.Values(PriceValueTypes.low) = item.Low
        record.Values(PriceValueTypes.open) = item.Open
        record.Values(PriceValueTypes.ePriceClose) = item.Open + item.Spread / 2
        record.Values(PriceValueTypes.last) = (item.Bid + item.Ask) / 2
        Return record
    End Function

    Public Function Current(symbol As String) As PriceRecord
        Dim item As Instrument = Find(symbol)
        If item Is Nothing Then Return Nothing
        SyncLock item
            Return item.History(item.History.Count - 1)
        End SyncLock
    End Function

    ''' <summary>The last price at or before time; Nothing before the first.</summary>
    Public Function Historic(symbol As String, time As Date) As PriceRecord
        Dim item As Instrument = Find(symbol)
        If item Is Nothing Then Return Nothing
        SyncLock item
            Return item.History.LastOrDefault(Function(r) r.EntryDate <= time)
        End SyncLock
    End Function

    ''' <summary>Moves each mid by exp(volatility * sqrt(interval in years) * a standard normal draw).</summary>
    Private Sub Tick(state As Object)
        For Each item As Instrument In Instruments.Values
            Dim record As PriceRecord
            SyncLock item
                Dim normal As Double = Math.Sqrt(-2 * Math.Log(1 - _random.NextDouble())) * Math.Cos(2 * Math.PI * _random.NextDouble())
                Dim mid As Double = (item.Bid + item.Spread / 2) * Math.Exp(item.Volatility * Math.Sqrt(_intervalSeconds / (365 * 86400)) * normal)
                item.Bid = Math.Round(mid - item.Spread / 2, item.Record.DecimalPlaces)
                item.High = Math.Max(item.High, item.Bid)
                item.Low = Math.Min(item.Low, item.Bid)
                record = Snapshot(item)
                item.History.Add(record)
                If item.History.Count > MaxHistory Then item.History.RemoveAt(0)
            End SyncLock
            RaiseEvent PriceChanged(record)
        Next
    End Sub

End Class
