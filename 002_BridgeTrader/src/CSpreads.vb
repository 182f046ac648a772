' Holds spread increments keyed first by spread number and symbol, then by account and transaction
' type. It fills them from an XML string and answers the four ISpreads increment queries.
' ImportSpreadsXML clears every map and passes each parsed value to StoreSpreadIncrement. Each
' query goes through GetSpreadIncrement, which resolves the symbol to its request key and checks a
' result cache. On a miss, GetSpreadValue totals the account's own increment with those of the
' accounts its account information points to. ExportSingleXML walks every stored request key and
' writes one account's totals, so queries made before an import see no stored increments and
' return zero.
Imports System.Collections.Generic
Imports System.Xml
Imports System.Text
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Public Class CSpreads
    Implements ISpreads

#Region " Private Types "
    ''' <summary>
    ''' Outer key of the stored increments; the spread number is kept in DealerIntervention.
    ''' Structure equality compares both fields, so the same number with another symbol is a
    ''' different key.
    ''' </summary>
    Private Structure RequestKey
        Public DealerIntervention As Integer
        Public Symbol As String
    End Structure
    ''' <summary>
    ''' Inner key: one stored increment per account and transaction type under each request key.
    ''' </summary>
    Private Structure SpreadKey
        Public AccountNumber As String
        Public TxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes
    End Structure
    Private Structure SpreadValueType
        Public AccountNumber As String
        Public TxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes
        Public Bid As Double
        Public Ask As Double
    End Structure
    Private Class SpreadValueList
        Inherits Dictionary(Of String, SpreadTxnTypeSpreadValueList)
    End Class
    Private Class SpreadTxnTypeSpreadValueList
        Inherits Dictionary(Of BridgeTraderInterfaces.BridgeTraderTxnTypes, SpreadValueType)
    End Class
    ''' <summary>
    ''' Top of the result cache chain: spread number, then account, then transaction type, then the
    ''' summed value.
    ''' </summary>
    Private Class SpreadNumberSpreadValueList
        Inherits Dictionary(Of Integer, SpreadValueList)
    End Class
#End Region
    Private mDebugModeOn As Boolean = True
    ''' <summary>
    ''' Raw increments exactly as imported, before any account chaining is added.
    ''' </summary>
    Private mSpreads As Dictionary(Of RequestKey, Dictionary(Of SpreadKey, SpreadValueType))
    ''' <summary>
    ''' Resolves a symbol, or a spread number written as text, to its request key.
    ''' </summary>
    Private mRequestKeys As Dictionary(Of String, RequestKey)
    Private mDBAccountInfoList As BridgeTraderInterfaces.IAccountInfoList
    ''' <summary>
    ''' Summed results from GetSpreadIncrement; only the constructor and a non-empty import replace
    ''' it.
    ''' </summary>
    Private mSpreadNumberSpreadValueList As SpreadNumberSpreadValueList

    ''' <summary>
    ''' The account list may be Nothing; GetSpreadValue then skips the account lookup.
    ''' </summary>
    Public Sub New(ByRef s As IAccountInfoList)
        mSpreads = New Dictionary(Of RequestKey, Dictionary(Of SpreadKey, SpreadValueType))
        mRequestKeys = New Dictionary(Of String, RequestKey)
        mSpreadNumberSpreadValueList = New SpreadNumberSpreadValueList
        mDBAccountInfoList = s
    End Sub
    ''' <summary>
    ''' Emits one Spread element per stored request key, with spot and option bid and ask totals for
    ''' the given account; as a side effect, these queries fill the result cache.
    ''' </summary>
    Public Function ExportSingleXML(ByVal AccountNumber As String) As String Implements ISpreads.ExportSingleXML
        Dim x As String
        Dim obSB As New System.Text.StringBuilder("")
        For Each rk As RequestKey In mSpreads.Keys
            ' Invariant culture keeps the decimal point in the same form that the import parses
            ' with.
            x = "<Spread SpreadNumber=""" & rk.DealerIntervention & """ Symbol=""" & rk.Symbol & """>" & _
                "<SpotSpreadIncrement><Bid>" & Me.SpotBidIncrement(AccountNumber, rk.Symbol).ToString(Globalization.CultureInfo.InvariantCulture) & "</Bid>" & _
                 "<Ask>" & Me.SpotAskIncrement(AccountNumber, rk.Symbol).ToString(Globalization.CultureInfo.InvariantCulture) & "</Ask></SpotSpreadIncrement>" & _
            "<OptionSpreadIncrement><Bid>" & Me.OptionBidIncrement(AccountNumber, rk.Symbol).ToString(Globalization.CultureInfo.InvariantCulture) & "</Bid><Ask>" & Me.OptionAskIncrement(AccountNumber, rk.Symbol).ToString(Globalization.CultureInfo.InvariantCulture) & "</Ask>" & _
            "</OptionSpreadIncrement></Spread>"
            obSB.Append(x)
        Next
        Return obSB.ToString
    End Function
    Friend Sub ImportSpreadsXML(ByVal xmlSpreads As String)
        Dim xmlDOM As XmlDocument
        ' An empty string leaves all current maps and cached results untouched.
        If xmlSpreads.Length > 0 Then
            ' The maps are replaced before parsing, so if LoadXml or a later parse throws, the
            ' earlier data is already gone and only what was stored so far remains.
            mSpreads = New Dictionary(Of RequestKey, Dictionary(Of SpreadKey, SpreadValueType))
            mRequestKeys = New Dictionary(Of String, RequestKey)
            mSpreadNumberSpreadValueList = New SpreadNumberSpreadValueList
            xmlDOM = New XmlDocument
            xmlDOM.LoadXml(xmlSpreads)
            Dim SpreadNumber As Integer, s As String, sv As SpreadValueType, cv As SpreadValueType
            For Each xml As XmlNode In xmlDOM.DocumentElement.ChildNodes
                SpreadNumber = 0
                s = ""
                ' Option elements carry every field as a direct child; any other element name
                ' besides the two handled is ignored.
                If xml.Name = "OptionSpreadIncrement" Then
                    sv = New SpreadValueType
                    mDebugModeOn = False
                    ' Each SelectSingleNode here returns Nothing when the child is missing, and
                    ' reading InnerText then throws, so every field is required in this form.
                    SpreadNumber = CInt(xml.SelectSingleNode("SpreadNumber").InnerText)
                    s = xml.SelectSingleNode("Symbol").InnerText
                    sv.AccountNumber = xml.SelectSingleNode("AccountNumber").InnerText
                    ' The transaction type comes from the element's content, not from its name, so
                    ' an option element can store a spot increment.
                    sv.TxnType = CType(CInt(xml.SelectSingleNode("TxnType").InnerText), BridgeTraderInterfaces.BridgeTraderTxnTypes)
                    sv.Ask = Double.Parse(xml.SelectSingleNode("Ask").InnerText, Globalization.CultureInfo.InvariantCulture)
                    sv.Bid = Double.Parse(xml.SelectSingleNode("Bid").InnerText, Globalization.CultureInfo.InvariantCulture)
                    StoreSpreadIncrement(SpreadNumber, s, sv)
                ElseIf xml.Name = "SpotSpreadIncrement" Then
                    mDebugModeOn = True
                    ' Spot elements carry the spread number and symbol once, with defaults passed
                    ' for when they are absent.
                    SpreadNumber = CInt(modBridgeTraderHelper.GetChildNodeValue(xml, "SpreadNumber", "0"))
                    s = modBridgeTraderHelper.GetChildNodeValue(xml, "Symbol", "")
                    For Each child As XmlNode In xml.ChildNodes
                        ' Every other child is read as one account's entry under the same spread
                        ' number and symbol.
                        If child.Name <> "SpreadNumber" AndAlso child.Name <> "Symbol" Then
                            cv = New SpreadValueType
                            cv.AccountNumber = modBridgeTraderHelper.GetChildNodeValue(child, "AccountNumber", "")
                            cv.TxnType = CType(CInt(modBridgeTraderHelper.GetChildNodeValue(child, "TxnType", "0")), BridgeTraderInterfaces.BridgeTraderTxnTypes)
                            cv.Ask = Double.Parse(modBridgeTraderHelper.GetChildNodeValue(child, "Ask", "0"), Globalization.CultureInfo.InvariantCulture)
                            cv.Bid = Double.Parse(modBridgeTraderHelper.GetChildNodeValue(child, "Bid", "0"), Globalization.CultureInfo.InvariantCulture)
                            StoreSpreadIncrement(SpreadNumber, s, cv)
                        End If
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds one increment under its request key, creating the inner dictionary and the lookup
    ''' entries on first use of that key.
    ''' </summary>
    Private Sub StoreSpreadIncrement(ByVal SpreadNumber As Integer, ByVal Symbol As String, ByVal sv As SpreadValueType)
        Dim rk As RequestKey, sk As SpreadKey
        Dim dict As Dictionary(Of SpreadKey, SpreadValueType)
        rk.DealerIntervention = SpreadNumber
        rk.Symbol = Symbol
        sk.AccountNumber = sv.AccountNumber
        sk.TxnType = sv.TxnType
        If mSpreads.ContainsKey(rk) Then
            dict = mSpreads(rk)
        Else
            dict = New Dictionary(Of SpreadKey, SpreadValueType)
            mSpreads.Add(rk, dict)
            ' Each request key is reachable both by symbol and by spread number text. Add throws
            ' if a symbol turns up under a second key, or if a symbol equals some spread number's
            ' text. A spread number that covers several symbols keeps its latest key.
            mRequestKeys.Add(rk.Symbol, rk)
            mRequestKeys(rk.DealerIntervention.ToString) = rk
        End If
        ' Add throws if the same account and transaction type appear twice under one spread number
        ' and symbol, which aborts the rest of the import.
        dict.Add(sk, sv)
        mSpreads(rk) = dict
    End Sub
    ''' <summary>
    ''' An unknown symbol gives the default key, with spread number 0 and a Nothing symbol. No
    ''' stored request key has a Nothing symbol, so the raw lookup adds nothing, but the cache is
    ''' still indexed under spread number 0.
    ''' </summary>
    Private Function GetRequestKey(ByVal Symbol As String) As RequestKey
        If mRequestKeys.ContainsKey(Symbol) Then
            Return mRequestKeys.Item(Symbol)
        End If
        GetRequestKey = Nothing
    End Function
    Private Function GetSpreadIncrement(ByVal AccountNumber As String, ByVal Symbol As String _
        , ByVal TxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes _
        , ByVal ValueType As FxBPricesInterfaces.PriceValueTypes) As Double

        Dim rk As RequestKey, sv As SpreadValueType
        Dim sList As SpreadValueList, tList As SpreadTxnTypeSpreadValueList
        Dim foundIt As Boolean
        GetSpreadIncrement = 0

        sv = New SpreadValueType
        rk = GetRequestKey(Symbol)
        sList = Nothing
        tList = Nothing
        foundIt = False
        ' The cache is indexed by the key's spread number, then account, then transaction type;
        ' the symbol itself is not part of the cache index.
        mSpreadNumberSpreadValueList.TryGetValue(rk.DealerIntervention, sList)
        If sList IsNot Nothing Then
            sList.TryGetValue(AccountNumber, tList)
        End If
        If tList IsNot Nothing Then
            If tList.TryGetValue(TxnType, sv) Then
                foundIt = True
            End If
        End If
        ' On a miss, sv starts with zero bid and ask, and GetSpreadValue adds the increments into
        ' it.
        If Not foundIt Then
            sv.AccountNumber = AccountNumber
            sv.TxnType = TxnType
            GetSpreadValue(AccountNumber, Symbol, TxnType, sv)
            If sList Is Nothing Then
                sList = New SpreadValueList
            End If
            If tList Is Nothing Then
                tList = New SpreadTxnTypeSpreadValueList
            End If
            ' Both bid and ask are cached together, so asking for the other side with the same
            ' account and type is then a hit. Missing cache levels are created here.
            tList(TxnType) = sv
            sList(AccountNumber) = tList
            mSpreadNumberSpreadValueList(rk.DealerIntervention) = sList
        End If
        ' Any value type other than ask returns the bid.
        If ValueType = FxBPricesInterfaces.PriceValueTypes.pvAsk Then
            GetSpreadIncrement = sv.Ask
        Else
            GetSpreadIncrement = sv.Bid
        End If
    End Function

    ''' <summary>
    ''' Adds into sv rather than replacing it, so the recursive calls below build one running total
    ''' across the chain of accounts.
    ''' </summary>
    Private Sub GetSpreadValue(ByVal AccountNumber As String, ByVal Symbol As String, ByVal txnType As BridgeTraderTxnTypes, ByRef sv As SpreadValueType)
        Dim accountInfo As accountInfoStruct
        Dim rk As RequestKey, sk As SpreadKey, storedSv As SpreadValueType
        Dim dict As Dictionary(Of SpreadKey, SpreadValueType)
        Dim rv As Hashtable

        If mDBAccountInfoList IsNot Nothing Then
            '-- Looks up the account's information, which decides
            '   whose spreads are added to the account's own.
            rv = mDBAccountInfoList.GetAccounts
            If rv IsNot Nothing Then
                ' When the account list and its table exist, CInt throws for an account number
                ' that is not numeric.
                If rv.ContainsKey(CInt(AccountNumber)) Then
                    accountInfo = CType(rv(CInt(AccountNumber)), accountInfoStruct)
                End If
            End If
        End If
        rk = GetRequestKey(Symbol)
        sk.AccountNumber = AccountNumber
        sk.TxnType = txnType
        ' The account's own stored increment for this symbol and type is added first; if none is
        ' stored, nothing is added at this level.
        If mSpreads.ContainsKey(rk) Then
            dict = mSpreads(rk)
            If dict.ContainsKey(sk) Then
                storedSv = dict(sk)
                sv.Ask += storedSv.Ask
                sv.Bid += storedSv.Bid
            End If
        End If

        ' Spot increments add the office, group or master increments; option increments stand
        ' alone, whatever order the imported elements came in.
        If txnType = BridgeTraderTxnTypes.SpotTrade Then
            ' Example: an account with PersonType 4 and GroupNumber 7 has an own spot bid of 0.5,
            ' and account "7" stores 0.3. The total becomes 0.8, plus whatever account 7's own
            ' information leads to. With GroupNumber 0, the same person type goes to the office
            ' number instead.
            If (accountInfo.PersonType = 1) Or (accountInfo.PersonType = 4 And accountInfo.GroupNumber <= 0) Or (accountInfo.PersonType = 6) Then
                GetSpreadValue(accountInfo.OfficeNumber.ToString, Symbol, txnType, sv)
            ElseIf (accountInfo.PersonType = 2) Or (accountInfo.PersonType = 5) Then
                '-- Process as a master account
                GetSpreadValue("0", Symbol, txnType, sv)
            ElseIf (accountInfo.PersonType = 4 And accountInfo.GroupNumber > 0) Then
                ' The group number is used as an account number for both the stored-increment
                ' lookup and the account information lookup.
                GetSpreadValue(accountInfo.GroupNumber.ToString, Symbol, txnType, sv)
            End If
        End If
    End Sub
#Region " IMPLEMENTS ISPREADS "

    ''' <summary>
    ''' These four functions are private, so they are reached only through ISpreads. Each one fixes
    ''' the transaction type and side, and all four share GetSpreadIncrement's cache.
    ''' </summary>
    Private Function SpotBidIncrement(ByVal AccountNumber As String, ByVal Symbol As String) As Double Implements BridgeTraderInterfaces.ISpreads.SpotBidIncrement
        SpotBidIncrement = GetSpreadIncrement(AccountNumber, Symbol, BridgeTraderInterfaces.BridgeTraderTxnTypes.SpotTrade, FxBPricesInterfaces.PriceValueTypes.pvBid)
    End Function

    Private Function SpotAskIncrement(ByVal AccountNumber As String, ByVal Symbol As String) As Double Implements BridgeTraderInterfaces.ISpreads.SpotAskIncrement
        SpotAskIncrement = GetSpreadIncrement(AccountNumber, Symbol, BridgeTraderInterfaces.BridgeTraderTxnTypes.SpotTrade, FxBPricesInterfaces.PriceValueTypes.pvAsk)
    End Function

    Private Function OptionBidIncrement(ByVal AccountNumber As String, ByVal Symbol As String) As Double Implements BridgeTraderInterfaces.ISpreads.OptionBidIncrement
        OptionBidIncrement = GetSpreadIncrement(AccountNumber, Symbol, BridgeTraderInterfaces.BridgeTraderTxnTypes.OptionTrade, FxBPricesInterfaces.PriceValueTypes.pvBid)
    End Function

    Private Function OptionAskIncrement(ByVal AccountNumber As String, ByVal Symbol As String) As Double Implements BridgeTraderInterfaces.ISpreads.OptionAskIncrement
        OptionAskIncrement = GetSpreadIncrement(AccountNumber, Symbol, BridgeTraderInterfaces.BridgeTraderTxnTypes.OptionTrade, FxBPricesInterfaces.PriceValueTypes.pvAsk)
    End Function
#End Region

End Class
