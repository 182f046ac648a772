Namespace FxBPrices
Public Module CollectionExtensions
    ''' <summary>
    ''' The lock is the dictionary's ICollection.SyncRoot. It only guards against code that takes
    ''' the same lock, so direct reads or writes on the dictionary bypass it.
    ''' </summary>
    Public Function GetValueThreaded(Of TKey, TValue)(ByVal dictObj As Dictionary(Of TKey, TValue), ByVal key As TKey, ByVal defaultValue As TValue) As TValue
        ' When the dictionary is Nothing, this returns Nothing rather than defaultValue.
        If dictObj Is Nothing Then Return Nothing
        SyncLock DirectCast(dictObj, ICollection).SyncRoot
            Dim value As TValue = Nothing
            If dictObj.TryGetValue(key, value) Then
                Return value
            Else
                Return defaultValue

            End If
        End SyncLock
    End Function

    Public Sub SetValueThreaded(Of TKey, TValue)(dictObj As Dictionary(Of TKey, TValue), ByVal key As TKey, ByVal Value As TValue)
        If dictObj Is Nothing Then Exit Sub

        SyncLock DirectCast(dictObj, ICollection).SyncRoot
            ' Monitor locks are reentrant, so calling GetValueThreaded while already holding
            ' SyncRoot does not deadlock. Passing Nothing as the default means a missing key gives
            ' no old value to dispose.
            Dim oldValue As IDisposable = TryCast(GetValueThreaded(dictObj, key, Nothing), IDisposable)


            If oldValue IsNot Nothing Then

                'prevent to destroy a still valid object
                If (ReferenceEquals(oldValue, Value)) Then Return

                'to avoid memeory leak, call disppose if available before
                'setting a new value
                oldValue.Dispose()
            Else
                'in case of the object not exists on dictionary, just add it
            End If

            dictObj(key) = Value
        End SyncLock


    End Sub

    Public Sub ClearThreaded(Of TKey, TValue)(dictObj As Dictionary(Of TKey, TValue))
        If dictObj Is Nothing Then Exit Sub

        SyncLock DirectCast(dictObj, ICollection).SyncRoot
            'In case of implement the disposable pattern we dispose first any instance before clear
            If (GetType(IDisposable).IsAssignableFrom(GetType(TValue))) Then
                Dim disposable As IDisposable

                ' If any Dispose throws, later values are not disposed and Clear is never reached,
                ' although the lock is still released.
                Try
                    With dictObj.Values.GetEnumerator
                        While .MoveNext
                            disposable = .Current
                            If disposable IsNot Nothing Then
                                disposable.Dispose()
                            End If
                        End While
                    End With

                Finally
                    disposable = Nothing
                End Try
            End If

            dictObj.Clear()

        End SyncLock
    End Sub
End Module
End Namespace
