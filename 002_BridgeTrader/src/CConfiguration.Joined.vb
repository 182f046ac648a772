Imports BridgeTraderInterfaces

''' <summary>
''' What the remoting client sends when it attaches (the session, the user, the application) and
''' the export of the loaded rows.
''' </summary>
Partial Public Class CConfiguration

    Friend ReadOnly Property SessionId As String
        Get
            If m_bridgeTrader Is Nothing Then Return Nothing
            Return DirectCast(m_bridgeTrader, IBridgeTrader).SessionID
        End Get
    End Property

    Friend ReadOnly Property UserId As String
        Get
            If m_bridgeTrader Is Nothing Then Return Nothing
            Return DirectCast(m_bridgeTrader, IBridgeTrader).UserID
        End Get
    End Property

    ''' <summary>The application that connects, as Init named it.</summary>
    Friend ReadOnly Property ClientType As String
        Get
            If m_bridgeTrader Is Nothing Then Return Nothing
            Return m_bridgeTrader.AppName
        End Get
    End Property

    Partial Private Class CConfigurationData

        ''' <summary>
        ''' The rows per category and tag: a rowconfigtags element per category holding what
        ''' CTaggedRows writes for its tags.
        ''' </summary>
        Public Function ToXml() As String
            Dim doc As New Xml.XmlDocument
            Dim root As Xml.XmlNode = doc.AppendChild(doc.CreateElement("rowconfiguration"))
            For Each category As String In m_symbolTags.Keys
                Dim categoryNode As Xml.XmlNode = modBridgeTraderHelper.XMLAppendChildNode(doc, root, "rowconfigtags")
                modBridgeTraderHelper.XMLCreateAttribute(doc, categoryNode, "rowcategory", category)
                Dim rows As New CTaggedRows
                For Each tagKey As CTagKey In m_symbolTags(category)
                    rows(tagKey.Tag) = GetRows(category, tagKey.Tag)
                Next
                rows.AppendXml(doc, categoryNode)
            Next
            Return doc.OuterXml
        End Function

    End Class

End Class
