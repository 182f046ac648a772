' Loads liquidity provider rows from an XML string into a hashtable keyed by provider ID and
' answers lookups from it, taking the table's SyncRoot lock for every access. Lookups find nothing
' until Init has run. GetLiquidityProviders returns the shared table itself, while
' LiquidityProvider returns one row, or a row with lpID -1 when the ID is unknown.
Imports BridgeTraderInterfaces

''' <summary>Provides stats about liquidity providers available</summary>
Public Class CLiquidityProviders : Implements ILiquidityProviders
    Private lpData As Hashtable = New Hashtable

    ''' <summary>
    ''' Returns False only for a Nothing string. Malformed XML makes LoadXml throw out of the
    ''' method, but a bad row is skipped and True is still returned.
    ''' </summary>
    Friend Function Init(ByRef aLiquidityProviders As String) As Boolean
        Dim liquidityProviders As New System.Xml.XmlDocument
        Dim lckLiquidityProviders As Object
        Dim lpRow As lpRowStruct

        If aLiquidityProviders Is Nothing Then
            Return False
        End If

        liquidityProviders.LoadXml(aLiquidityProviders)

        lckLiquidityProviders = lpData.SyncRoot

        SyncLock lckLiquidityProviders
            ' Rows are the children of the root element. This is the last index, so an
            ' empty root gives -1 and no rows load.
            Dim reccount As Integer = liquidityProviders.DocumentElement.ChildNodes.Count - 1
            Dim counter As Integer = 0
            Dim childnode As System.Xml.XmlNode

            Do While counter <= reccount
                Try
                    childnode = liquidityProviders.DocumentElement.ChildNodes.Item(counter)

                    ' Each field is read as the text of a child node. If a node is missing or its
                    ' text is not numeric, the row throws and is skipped whole; any rows already
                    ' stored stay.
                    lpRow.lpID = CInt(childnode.SelectSingleNode(PXlcZ("570F764B7B687601")).InnerText)
                    lpRow.lpName = childnode.SelectSingleNode(YNlcZ("365D1C103B06")).InnerText
                    lpRow.active = CInt(childnode.SelectSingleNode(ZvlcZ("0427132F")).InnerText)
                    lpRow.serviceReady = CInt(childnode.SelectSingleNode(PXlcZ("4225433C7819")).InnerText)
                    lpRow.txnType = CInt(childnode.SelectSingleNode(qjlcZ("B3EFDB13AFE3")).InnerText)
                    lpRow.prefSettingsFeed = CInt(childnode.SelectSingleNode(PXlcZ("0F7C7950")).InnerText)
                    lpRow.dealerEnabled = CInt(childnode.SelectSingleNode(qjlcZ("49184F542043")).InnerText)

                    ' Assigning through Item adds or overwrites, so when an ID repeats, the last
                    ' row read wins.
                    lpData.Item(lpRow.lpID) = lpRow
                Catch ex As Exception
                End Try
                counter += 1
            Loop
        End SyncLock

        Return True
    End Function
    Public Function GetLiquidityProviders() As Hashtable Implements ILiquidityProviders.GetLiquidityProviders
        SyncLock lpData.SyncRoot
            ' The lock covers only the return, so callers get the live table, not a snapshot.
            Return lpData
        End SyncLock
    End Function
    Public Function LiquidityProvider(ByVal lpID As Integer) As lpRowStruct Implements ILiquidityProviders.LiquidityProvider
        Dim lpRow As New lpRowStruct
        ' An lpID of -1 tells callers the ID was not found; otherwise the stored row replaces this
        ' one.
        lpRow.lpID = -1

        SyncLock lpData.SyncRoot
            If lpData.ContainsKey(lpID) Then
                lpRow = CType(lpData.Item(lpID), lpRowStruct)
            End If
        End SyncLock

        Return lpRow
    End Function
End Class
