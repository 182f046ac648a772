' Caches one account object per account number, under a lock on the dictionary's SyncRoot, and
' creates each entry the first time GetAccount sees that number. A new account is built from an
' already cached account that reports owning the number, or else from the trader object given to
' the constructor. GetOpenPosition searches every cached account, and Dispose tears the cache
' down.
Imports BridgeTraderInterfaces

Public Class CBTAccounts
    Implements IBTAccounts


    Private fAccounts As Dictionary(Of String, CBTAccount)
    Private fBridgeTrader As IBridgeTrader

    Public Sub New(ByRef s As IBridgeTrader)
        fAccounts = New Dictionary(Of String, CBTAccount)
        fBridgeTrader = s
    End Sub

    ''' <summary>
    ''' Blank or whitespace numbers return Nothing and are never cached; otherwise repeated calls
    ''' for the same number return the same instance.
    ''' </summary>
    Private Function GetAccount(accountNumber As String) As IBTAccount Implements IBTAccounts.GetAccount
        If IsNullOrWhiteSpace(accountNumber) Then Return Nothing
        SyncLock CType(fAccounts, ICollection).SyncRoot
            Dim a As CBTAccount = Nothing
            If (Not fAccounts.TryGetValue(accountNumber, a)) Then
                ' The loop does not stop at a match, so when several cached accounts own the
                ' number the last one enumerated becomes the parent.
                With fAccounts.Values.GetEnumerator()
                    While .MoveNext()
                        If .Current.HasAccount(accountNumber) Then
                            a = New CBTAccount(accountNumber, .Current)
                        End If
                    End While
                End With
                If a Is Nothing Then a = New CBTAccount(accountNumber, fBridgeTrader)
                fAccounts(accountNumber) = a
            End If
            Return a
        End SyncLock
    End Function

    Private Sub Dispose() Implements System.IDisposable.Dispose
        For Each c As IBTAccount In fAccounts.Values
            Try
                DirectCast(c, IDisposable).Dispose()
            Catch ex As Exception

            End Try
        Next
        fAccounts.Clear()
        fBridgeTrader = Nothing
    End Sub

    Public Function GetOpenPosition(orderNumber As String) As IBTOpenPosition
        Dim f As IBTOpenPosition = Nothing
        SyncLock CType(fAccounts, ICollection).SyncRoot
            For Each c As IBTAccount In fAccounts.Values
                ' Long.Parse throws for a non-numeric order number; when several accounts hold the
                ' order, the last one found is returned.
                If c.OpenPosition(Long.Parse(orderNumber)) IsNot Nothing Then
                    f = c.OpenPosition(Long.Parse(orderNumber))
                End If
            Next
        End SyncLock
        Return f
    End Function

End Class
