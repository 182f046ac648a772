Imports System.Globalization
Imports System.Xml
Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' Helpers and XML names shared by the prices classes. The texts of most XML names are unknown
    ''' here, so each holds the code's obfuscated name as a placeholder (see the README).
    ''' </summary>
    Public Module modSharedFunctions

        Public Const CompanySettingsCollNodeName As String = "CompanySettingsColl"
        Public Const OptionsRootNodeName As String = "OptionsRoot"
        ''' <summary>The period node of the element and of the attribute layout (see PricesExporter).</summary>
        Public Const ModelNodeName As String = "IHRXMMktclWFyOzDJfHVKniDDHBEA"
        Public Const ModelAttribNodeName As String = "IRgQRpQwqCjFfqsZBxMzOmpvesmx"
        ''' <summary>The name under which CPricesSettings writes its model number.</summary>
        Public Const ModelNumberNodeName As String = "ModelNumber"
        Public Const ModelNumberAttribName As String = ModelNumberNodeName

        Public Const CompanySettingsAttribNodeName As String = "hDLmlpluVJNZqsaaRGjXBIbQapreA"
        Public Const CompanySettingsNodeName As String = "mbLteHfwreKFfvwCeXiqpUoGpjIc"
        Public Const FormatCodeAttribName As String = "zfyimddSInRqkDHWRVfxlSAvuestA"
        Public Const TitleAttribName As String = "NshdsaDHNOJJHSHioCkFhtVdrXLrB"
        Public Const TextAttribName As String = "FNToxceRJEjAfMniODdMCmzqQlxlA"
        Public Const AskQtyAttribName As String = "zrOuuDjvbsinDVJgUjmejXtkgfbaA"
        Public Const RateOldAttribName As String = "XmoEvmmyzztmtXZNwkVakGNGWSec"
        Public Const RateAttribName As String = "UEWUxwFOdxMDBouCfdoQKTRxvbuy"
        Public Const SwapPriceAttribName As String = "WUHdrWefYXRHZnAqYXnQDWEdrWhM"
        Public Const MSFactorAttribName As String = "MOuSwHEUanzfAaiBrKATXRlhAhNO"
        Public Const BidCorrectionAttribName As String = "tZXKoFjgRYjAMoLdzTRDKbyEwaiU"
        Public Const SpreadFactorAttribName As String = "aYhwzWtXsDjRifLdyzBsKGNHSNab"
        Public Const Spread10MMAttribName As String = "OLFjzAeVJuAnACUiTLFLhAWVydDA"
        Public Const SpreadCorrectionAttribName As String = "mQnNunPbmAuaotvBwhJvhEMixuou"
        Public Const BidCorrectionOldAttribName As String = "IYUZxGWpJMmXkeJzxJgdxNwbltql"
        Public Const ExpiryAttribName As String = "LqUgRaGCYIuwRoVpwlHmhcwDmGbWb"
        Public Const DeleteAttribName As String = "ozrvYNuJlANiRGOwWMlTOUrNNGMM"
        Public Const ExpiryMonthAttribName As String = "PzTvgtzxqTdcrkWGJtgVcYvFXrTh"
        Public Const FormatCodeNodeName As String = "sEhxajbKeKjxuOUqnbqtjQyAuFXTA"
        Public Const TitleNodeName As String = "ABuCBEheKANTxdEWxJBoNeZStrKrA"
        Public Const TextNodeName As String = "gAhtcyvRGBIYnGwSPoWUMesFeivh"
        Public Const AskQtyNodeName As String = "ICvdPkawOLmcNlBEpOshAKvwztDq"
        Public Const RateOldNodeName As String = "QXVRlnVMAUJpBHXXCDSlwgfTHofj"
        Public Const RateNodeName As String = "lPoHySyscLgiGblZwOTsnftYpiRn"
        Public Const SwapPriceNodeName As String = "OmJgsVAxigTOfoqFuCNupqKsJPzXA"
        Public Const MSFactorNodeName As String = "ulAnVtBQtwwoCPppgdKADzALcoJfb"
        Public Const BidCorrectionNodeName As String = "WXUtpvTByJvyCDBwILBxNbYSlTMS"
        Public Const SpreadFactorNodeName As String = "qSQyWZiGdSGgZeLOMrpLBkWaVtRB"
        Public Const Spread10MMNodeName As String = "KzyTnrRzDNUpwiMIoPorvpsgGWsQ"
        Public Const SpreadCorrectionNodeName As String = "CiEgWYaqngktAFFHLlkJpvgZuppqA"
        Public Const BidCorrectionOldNodeName As String = "thgmsLCGhovdOBQcbsFrKlOaQaxK"
        Public Const ExpiryNodeName As String = "vYexnvNbhuARZFwTEYHYrqwmldZr"
        Public Const ModelNodeDeleteAttribName As String = "jbNaCPqBoAtVowKHqDnMVGJmHgaM"
        Public Const ModelNodeExpiryMonthAttribName As String = "zmjrLtAEWeZTqpBlEHNMpYTufSiK"

        ''' <summary>Rates used when no rate is known for an expiry.</summary>
        Public ReadOnly DefaultInterestRates As New InterestRates(New IRValues(0, 0))
        ''' <summary>What IRUsed reports when an option has no data.</summary>
        Public ReadOnly EmptyInterestRates As New InterestRates(New IRValues(0, 0))
        Public ReadOnly NullCache As COptionQuote.volStatusCache = COptionQuote.volStatusCache.CreateCache(0, 0, genericStatus.Failed, 0, 0)

        Public Enum SitePriceKind
            ''' <summary>The middle of the bid and the ask as the site sends them.</summary>
            SiteRaw
        End Enum

        Public Function GetSitePrice(prices As IPrices, kind As SitePriceKind) As Double
            Return (prices.PriceData(PriceValueTypes.Bid) + prices.PriceData(PriceValueTypes.Ask)) / 2
        End Function

        ''' <summary>Folds a Long into Integer range without overflowing (for hash codes).</summary>
        Public Function LongToIntegerNoOverflow(value As Long) As Integer
            Return CInt(value Mod Integer.MaxValue)
        End Function

        Public Function RoundPrice(value As Double, decimals As Integer) As Double
            Return Math.Round(value, Math.Max(0, Math.Min(15, decimals)), MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>
        ''' Parses a date written in English (en-US) form; on failure result gets defaultValue.
        ''' </summary>
        Public Function TryParseDateEnglish(text As String, styles As DateTimeStyles, ByRef result As Date, defaultValue As Date) As Boolean
            If Date.TryParse(text, CultureInfo.GetCultureInfo("en-US"), styles, result) Then Return True
            result = defaultValue
            Return False
        End Function

        Public Function CreateXMLNode(doc As XmlDocument, name As String) As XmlNode
            Return doc.CreateElement(name)
        End Function

        ''' <summary>Appends an element holding value as text (invariant culture) to parent.</summary>
        Public Function AppendXmlNode(parent As XmlNode, name As String, value As Object) As XmlNode
            Dim node As XmlNode = parent.OwnerDocument.CreateElement(name)
            node.InnerText = ToXmlText(value)
            Return parent.AppendChild(node)
        End Function

        ''' <summary>Sets an attribute to value as text (invariant culture).</summary>
        Public Sub SetXmlAttribute(node As XmlNode, name As String, value As Object)
            Dim attribute As XmlAttribute = node.OwnerDocument.CreateAttribute(name)
            attribute.Value = ToXmlText(value)
            node.Attributes.SetNamedItem(attribute)
        End Sub

        ''' <summary>The value of an attribute, or Nothing.</summary>
        Public Function GetXmlAttribute(node As XmlNode, name As String) As String
            Dim attribute As XmlAttribute = node.Attributes(name)
            Return If(attribute Is Nothing, Nothing, attribute.Value)
        End Function

        Private Function ToXmlText(value As Object) As String
            If TypeOf value Is Date Then Return FormatXmlDate(CDate(value))
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date as XML text.</summary>
        Public Function FormatXmlDate(value As Date) As String
            Return value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date from XML text, or from text in the current culture.</summary>
        Public Function ParseXmlDate(text As String) As Date
            Dim result As Date
            If Date.TryParseExact(text, "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
            Return Date.Parse(text, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A number from XML text, or defaultValue.</summary>
        Public Function ParseXmlDouble(text As String, defaultValue As Integer) As Double
            Dim result As Double
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
            Return defaultValue
        End Function

        Public Function ParseXmlShort(text As String) As Short
            Return CShort(ParseXmlDouble(text, 0))
        End Function

        ''' <summary>
        ''' The header of other (its root's attributes, or its root's child elements other than
        ''' periods) where it differs from that of current, under a root of the same name.
        ''' </summary>
        Public Function BuildHeaderDiffNode(current As XmlDocument, other As XmlDocument) As XmlNode
            Dim root As XmlElement = current.DocumentElement
            Dim result As XmlNode = other.CreateElement(other.DocumentElement.Name)
            For Each attribute As XmlAttribute In other.DocumentElement.Attributes
                If root.GetAttribute(attribute.Name) <> attribute.Value Then SetXmlAttribute(result, attribute.Name, attribute.Value)
            Next
            For Each child As XmlNode In other.DocumentElement.ChildNodes
                If child.Name = ModelNodeName OrElse child.Name = ModelAttribNodeName Then Continue For
                Dim mine As XmlNode = root.SelectSingleNode(child.Name)
                If mine Is Nothing OrElse mine.InnerText <> child.InnerText Then result.AppendChild(child.CloneNode(True))
            Next
            Return result
        End Function

    End Module

End Namespace
