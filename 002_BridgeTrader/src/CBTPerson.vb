' Wraps a person record received as an XML string and exposes its attributes through
' IBridgeTraderPerson. Deserialize must run first: it loads and checks the text. Each property
' then reads one attribute from the first child of the document's first node, passing an empty
' string as the default. Numeric and enum values are converted from that attribute text on every
' read, and nothing is cached.
Imports BridgeTraderInterfaces
Imports System.Xml
Imports System.Runtime.InteropServices

''' <summary>
''' The ProgId is the name COM clients use to create this class.
''' </summary>
<ProgId("BTLNET.CBTPerson")>
Public Class CBTPerson
    Implements IBridgeTraderPerson


    Private xmlDoc As XmlDocument

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Raises error vbObjectError + 10006 when the text does not parse or its root element has no
    ''' children, so a lone self-closing root is rejected; ok therefore marks failure here, not
    ''' success.
    ''' </summary>
    Friend Sub Deserialize(s As String)
        Dim ok As Boolean
        Try
            xmlDoc = New XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities that the text
            ' refers to.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(s)
            If xmlDoc.DocumentElement.ChildNodes.Count = 0 Then ok = True
        Catch ex As Exception
            ok = True
        End Try
        If ok Then Err.Raise(vbObjectError + 10006, cErrSource, cErrInvalidPersonXml)
    End Sub

    ''' <summary>
    ''' These properties are Private, so callers reach them only through the interface; before
    ''' Deserialize has run, xmlDoc is Nothing and any read throws.
    ''' </summary>
    Private ReadOnly Property Broker As String Implements IBridgeTraderPerson.Broker
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrBroker, "")
        End Get
    End Property

    Private ReadOnly Property Clerk As String Implements IBridgeTraderPerson.Clerk
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrClerk, "")
        End Get
    End Property

    Private ReadOnly Property Fee As Double Implements IBridgeTraderPerson.Fee
        Get
            Return ParseDouble(GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrFee, ""))
        End Get
    End Property

    Private ReadOnly Property FirstName As String Implements IBridgeTraderPerson.FirstName
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrFirstName, "")
        End Get
    End Property

    Private ReadOnly Property LastName As String Implements IBridgeTraderPerson.LastName
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrLastName, "")
        End Get
    End Property

    Private ReadOnly Property MiddleName As String Implements IBridgeTraderPerson.MiddleName
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrMiddleName, "")
        End Get
    End Property

    Private ReadOnly Property OfficeNumber As String Implements IBridgeTraderPerson.OfficeNumber
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrOfficeNumber, "")
        End Get
    End Property

    Private ReadOnly Property PersonLevel As Integer Implements IBridgeTraderPerson.PersonLevel
        Get
            Return ParseInteger(GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrPersonLevel, ""))
        End Get
    End Property

    Private ReadOnly Property PersonNumber As String Implements IBridgeTraderPerson.PersonNumber
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrPersonNumber, "")
        End Get
    End Property

    Private ReadOnly Property PersonType As BridgeTraderPersonTypes Implements IBridgeTraderPerson.PersonType
        Get
            ' CType to an enum does not check the value, so an integer with no named member passes
            ' through unchanged.
            Return CType(ParseInteger(GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrPersonType, "")), BridgeTraderPersonTypes)
        End Get
    End Property

    Private ReadOnly Property Suffix As String Implements IBridgeTraderPerson.Suffix
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrSuffix, "")
        End Get
    End Property

    Private ReadOnly Property Title As String Implements IBridgeTraderPerson.Title
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrTitle, "")
        End Get
    End Property

    Private ReadOnly Property Email As String Implements IBridgeTraderPerson.Email
        Get
            Return GetAttributeValue(xmlDoc.FirstChild.FirstChild, cAttrEmail, "")
        End Get
    End Property
End Class
