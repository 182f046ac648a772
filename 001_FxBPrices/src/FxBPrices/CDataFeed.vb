' Holds one data feed's record: a name, an integer source ID, a process class name and a
' description, each read and written through a plain property with no checks.
Namespace FxBPrices
    Public Class CDataFeed
        Private mName As String
        Private mSourceID As Integer
        Private mProcessClassName As String
        Private mDescription As String
        Public Sub New()
            mName = ""
            ' A feed built with no arguments gets empty strings and a SourceID of -99, so no field
            ' starts as Nothing.
            mSourceID = -99
            mProcessClassName = ""
            mDescription = ""
        End Sub
        ''' <summary>
        ''' Stores the four arguments as given: Nothing strings and any integer, including one
        ''' already used by another feed, are accepted.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal sourceID As Integer, ByVal processClassName As String, ByVal description As String)
            Me.mName = name
            Me.mSourceID = sourceID
            Me.mProcessClassName = processClassName
            Me.mDescription = description
        End Sub
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                mName = value
            End Set
        End Property
        ''' <summary>
        ''' SourceID is one of the two keys, with Name, that CDataFeedsCollection uses to look up a
        ''' feed.
        ''' </summary>
        Public Property SourceID As Integer
            Get
                Return mSourceID
            End Get
            Set(value As Integer)
                mSourceID = value
            End Set
        End Property
        Public Property ProcessClassName As String
            Get
                Return mProcessClassName
            End Get
            Set(value As String)
                mProcessClassName = value
            End Set
        End Property
        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(value As String)
                mDescription = value
            End Set
        End Property
    End Class
End Namespace
