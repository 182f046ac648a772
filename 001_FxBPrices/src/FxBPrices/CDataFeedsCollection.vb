' Stores feeds in insertion order and maps each name and each source ID to its list position, so a
' feed can be found by position, name or source ID.
Imports System.Collections

Namespace FxBPrices
    Public Class CDataFeedsCollection
        Private mDataFeedsList As ArrayList
        Private mNameCollection As Hashtable
        Private mSourceIDiDCollection As Hashtable
        Public Sub New()
            mDataFeedsList = New ArrayList
            mNameCollection = New Hashtable
            mSourceIDiDCollection = New Hashtable
        End Sub

        Public Sub Add(ByVal DataFeed As CDataFeed)
            ' ArrayList.Add returns the new feed's index, which is stored under its name; a
            ' repeated name is overwritten to point at the newest feed.
            mNameCollection.Item(DataFeed.Name) = mDataFeedsList.Add(DataFeed)
            ' Copies that same index under the source ID, so the third feed added maps to 2 under
            ' both keys.
            mSourceIDiDCollection.Item(DataFeed.SourceID) = mNameCollection.Item(DataFeed.Name)
        End Sub
        Public Function Item(ByVal Index As Object) As CDataFeed
            Dim i As Integer

            ' A numeric string such as "2" is taken as a position, not a name.
            If IsNumeric(Index) Then
                i = Index
            Else
                If Not mNameCollection.ContainsKey(Index) Then Throw New ArgumentException("No feed has this name.", "Index")
                i = mNameCollection.Item(Index)
            End If

            Return (mDataFeedsList.Item(i))

        End Function

        Public Function ItemBySourceID(ByVal SourceID As Integer) As CDataFeed
            ' A missing key yields Nothing, which would convert to 0 and return the first feed, so
            ' the key is checked first.
            If Not mSourceIDiDCollection.ContainsKey(SourceID) Then Throw New ArgumentException("No feed has this source ID.", "SourceID")
            Dim i As Integer = mSourceIDiDCollection.Item(SourceID)
            Return (mDataFeedsList.Item(i))
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return mDataFeedsList.Count
            End Get
        End Property
    End Class
End Namespace
