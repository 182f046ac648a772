Imports System.Globalization
Imports System.Xml
Imports FxBPricesInterfaces

Namespace FxBPrices

    ''' <summary>
    ''' Helpers and XML names shared by the prices classes. The members with random 26-30 letter
    ''' names are the code's obfuscated names; their text values are not in the first commit, so
    ''' each name stands as its own placeholder value (see the README).
    ''' </summary>
    Public Module modSharedFunctions

        Public Const CompanySettingsCollNodeName As String = "CompanySettingsColl"
        Public Const OptionsRootNodeName As String = "OptionsRoot"
        ''' <summary>The period node of the element and of the attribute layout (see PricesExporter).</summary>
        Public Const ModelNodeName As String = IHRXMMktclWFyOzDJfHVKniDDHBEA
        Public Const ModelAttribNodeName As String = IRgQRpQwqCjFfqsZBxMzOmpvesmx
        ''' <summary>The name under which CPricesSettings writes its model number.</summary>
        Public Const ModelNumberNodeName As String = "ModelNumber"
        Public Const ModelNumberAttribName As String = ModelNumberNodeName

        Public Const hDLmlpluVJNZqsaaRGjXBIbQapreA As String = "hDLmlpluVJNZqsaaRGjXBIbQapreA"
        Public Const mbLteHfwreKFfvwCeXiqpUoGpjIc As String = "mbLteHfwreKFfvwCeXiqpUoGpjIc"
        Public Const zfyimddSInRqkDHWRVfxlSAvuestA As String = "zfyimddSInRqkDHWRVfxlSAvuestA"
        Public Const NshdsaDHNOJJHSHioCkFhtVdrXLrB As String = "NshdsaDHNOJJHSHioCkFhtVdrXLrB"
        Public Const FNToxceRJEjAfMniODdMCmzqQlxlA As String = "FNToxceRJEjAfMniODdMCmzqQlxlA"
        Public Const zrOuuDjvbsinDVJgUjmejXtkgfbaA As String = "zrOuuDjvbsinDVJgUjmejXtkgfbaA"
        Public Const XmoEvmmyzztmtXZNwkVakGNGWSec As String = "XmoEvmmyzztmtXZNwkVakGNGWSec"
        Public Const UEWUxwFOdxMDBouCfdoQKTRxvbuy As String = "UEWUxwFOdxMDBouCfdoQKTRxvbuy"
        Public Const WUHdrWefYXRHZnAqYXnQDWEdrWhM As String = "WUHdrWefYXRHZnAqYXnQDWEdrWhM"
        Public Const MOuSwHEUanzfAaiBrKATXRlhAhNO As String = "MOuSwHEUanzfAaiBrKATXRlhAhNO"
        Public Const tZXKoFjgRYjAMoLdzTRDKbyEwaiU As String = "tZXKoFjgRYjAMoLdzTRDKbyEwaiU"
        Public Const aYhwzWtXsDjRifLdyzBsKGNHSNab As String = "aYhwzWtXsDjRifLdyzBsKGNHSNab"
        Public Const OLFjzAeVJuAnACUiTLFLhAWVydDA As String = "OLFjzAeVJuAnACUiTLFLhAWVydDA"
        Public Const mQnNunPbmAuaotvBwhJvhEMixuou As String = "mQnNunPbmAuaotvBwhJvhEMixuou"
        Public Const IYUZxGWpJMmXkeJzxJgdxNwbltql As String = "IYUZxGWpJMmXkeJzxJgdxNwbltql"
        Public Const IRgQRpQwqCjFfqsZBxMzOmpvesmx As String = "IRgQRpQwqCjFfqsZBxMzOmpvesmx"
        Public Const LqUgRaGCYIuwRoVpwlHmhcwDmGbWb As String = "LqUgRaGCYIuwRoVpwlHmhcwDmGbWb"
        Public Const ozrvYNuJlANiRGOwWMlTOUrNNGMM As String = "ozrvYNuJlANiRGOwWMlTOUrNNGMM"
        Public Const PzTvgtzxqTdcrkWGJtgVcYvFXrTh As String = "PzTvgtzxqTdcrkWGJtgVcYvFXrTh"
        Public Const sEhxajbKeKjxuOUqnbqtjQyAuFXTA As String = "sEhxajbKeKjxuOUqnbqtjQyAuFXTA"
        Public Const ABuCBEheKANTxdEWxJBoNeZStrKrA As String = "ABuCBEheKANTxdEWxJBoNeZStrKrA"
        Public Const gAhtcyvRGBIYnGwSPoWUMesFeivh As String = "gAhtcyvRGBIYnGwSPoWUMesFeivh"
        Public Const ICvdPkawOLmcNlBEpOshAKvwztDq As String = "ICvdPkawOLmcNlBEpOshAKvwztDq"
        Public Const QXVRlnVMAUJpBHXXCDSlwgfTHofj As String = "QXVRlnVMAUJpBHXXCDSlwgfTHofj"
        Public Const lPoHySyscLgiGblZwOTsnftYpiRn As String = "lPoHySyscLgiGblZwOTsnftYpiRn"
        Public Const OmJgsVAxigTOfoqFuCNupqKsJPzXA As String = "OmJgsVAxigTOfoqFuCNupqKsJPzXA"
        Public Const ulAnVtBQtwwoCPppgdKADzALcoJfb As String = "ulAnVtBQtwwoCPppgdKADzALcoJfb"
        Public Const WXUtpvTByJvyCDBwILBxNbYSlTMS As String = "WXUtpvTByJvyCDBwILBxNbYSlTMS"
        Public Const qSQyWZiGdSGgZeLOMrpLBkWaVtRB As String = "qSQyWZiGdSGgZeLOMrpLBkWaVtRB"
        Public Const KzyTnrRzDNUpwiMIoPorvpsgGWsQ As String = "KzyTnrRzDNUpwiMIoPorvpsgGWsQ"
        Public Const CiEgWYaqngktAFFHLlkJpvgZuppqA As String = "CiEgWYaqngktAFFHLlkJpvgZuppqA"
        Public Const thgmsLCGhovdOBQcbsFrKlOaQaxK As String = "thgmsLCGhovdOBQcbsFrKlOaQaxK"
        Public Const IHRXMMktclWFyOzDJfHVKniDDHBEA As String = "IHRXMMktclWFyOzDJfHVKniDDHBEA"
        Public Const vYexnvNbhuARZFwTEYHYrqwmldZr As String = "vYexnvNbhuARZFwTEYHYrqwmldZr"
        Public Const jbNaCPqBoAtVowKHqDnMVGJmHgaM As String = "jbNaCPqBoAtVowKHqDnMVGJmHgaM"
        Public Const zmjrLtAEWeZTqpBlEHNMpYTufSiK As String = "zmjrLtAEWeZTqpBlEHNMpYTufSiK"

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
        Public Sub enTWeSqBywKKQWJruGctfuFlHvXs(node As XmlNode, name As String, value As Object)
            Dim attribute As XmlAttribute = node.OwnerDocument.CreateAttribute(name)
            attribute.Value = ToXmlText(value)
            node.Attributes.SetNamedItem(attribute)
        End Sub

        ''' <summary>The value of an attribute, or Nothing.</summary>
        Public Function aYOagKLbMVXHKmGtmqNZrlDDuzLT(node As XmlNode, name As String) As String
            Dim attribute As XmlAttribute = node.Attributes(name)
            Return If(attribute Is Nothing, Nothing, attribute.Value)
        End Function

        Private Function ToXmlText(value As Object) As String
            If TypeOf value Is Date Then Return NqFNFGGmZNeqwxnaQYQXmyFsecBC(CDate(value))
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date as XML text.</summary>
        Public Function NqFNFGGmZNeqwxnaQYQXmyFsecBC(value As Date) As String
            Return value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date from XML text, or from text in the current culture.</summary>
        Public Function ZETAxyAfHLnSQcFKJotFwupufgCAA(text As String) As Date
            Dim result As Date
            If Date.TryParseExact(text, "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
            Return Date.Parse(text, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A number from XML text, or defaultValue.</summary>
        Public Function HswnmNnOyjeeyBlIQdVYtUYiTSLaA(text As String, defaultValue As Integer) As Double
            Dim result As Double
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
            Return defaultValue
        End Function

        Public Function EtIlRCcRwkJgUyuzKvEEVjxadQsK(text As String) As Short
            Return CShort(HswnmNnOyjeeyBlIQdVYtUYiTSLaA(text, 0))
        End Function

        ''' <summary>
        ''' The header of other (its root's attributes, or its root's child elements other than
        ''' periods) where it differs from that of current, under a root of the same name.
        ''' </summary>
        Public Function wCWbgDVGgYHKtHKUNoUNkxvJveDY(current As XmlDocument, other As XmlDocument) As XmlNode
            Dim root As XmlElement = current.DocumentElement
            Dim result As XmlNode = other.CreateElement(other.DocumentElement.Name)
            For Each attribute As XmlAttribute In other.DocumentElement.Attributes
                If root.GetAttribute(attribute.Name) <> attribute.Value Then enTWeSqBywKKQWJruGctfuFlHvXs(result, attribute.Name, attribute.Value)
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
